/*
 * A single journal event kind, JournalEntryChanged, which is also the default 0.
 */
namespace UCServerConnector.EventingArgs
{
	public enum JournalEventType
	{
		JournalEntryChanged
	}
}
