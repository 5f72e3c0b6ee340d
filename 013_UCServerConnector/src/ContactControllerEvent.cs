/*
 * Handler signature pairing a sender object with ContactChangeArgs; DynamicRightsControllerEvent
 * uses the same argument type.
 */
using UCServerConnector.Model;
using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	public delegate void ContactControllerEvent(object o, ContactChangeArgs e);
}
