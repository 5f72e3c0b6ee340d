/*
 * Handler signature pairing a sender object with ContactStatusChangeEventArgs.
 */
using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	public delegate void ContactStatusControllerEvent(object o, ContactStatusChangeEventArgs e);
}
