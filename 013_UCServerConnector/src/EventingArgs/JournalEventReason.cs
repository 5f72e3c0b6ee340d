/*
 * Journal change reasons with explicit values 1 to 4; 0 has no name.
 */
namespace UCServerConnector.EventingArgs
{
	public enum JournalEventReason : int
	{
		NEW = 0x1,
		MODIFY = 0x2,
		DELETE = 0x3,
		NEW_OR_MODIFY = 0x4
	}
}
