/*
 * Two conversation event kinds: CONVERSATION_MESSAGES is 0 and CONVERSATION_STATUS is 1.
 */
namespace UCServerConnector.EventingArgs
{
	public enum ConversationEventType
	{
		CONVERSATION_MESSAGES,
		CONVERSATION_STATUS
	}
}
