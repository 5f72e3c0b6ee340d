/*
 * Handler signature pairing a sender object with JournalChangeArgs.
 */
using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	public delegate void JournalControllerEvent(object o, JournalChangeArgs e);
}
