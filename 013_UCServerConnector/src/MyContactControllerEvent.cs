/*
 * Handler signature whose sender is typed as Contact rather than object, paired with
 * MyContactChangeArgs.
 */
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
	public delegate void MyContactControllerEvent(Contact o, MyContactChangeArgs e);
}
