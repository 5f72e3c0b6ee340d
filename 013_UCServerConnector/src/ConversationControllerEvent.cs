/*
 * Handler signature pairing a sender object with ConversationEventArgs.
 */
using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	public delegate void ConversationControllerEvent(object o, ConversationEventArgs e);
}
