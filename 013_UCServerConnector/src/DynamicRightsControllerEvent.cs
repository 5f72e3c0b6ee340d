/*
 * Handler signature reusing ContactChangeArgs, the same argument type as ContactControllerEvent.
 */
using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	public delegate void DynamicRightsControllerEvent(object o, ContactChangeArgs e);
}
