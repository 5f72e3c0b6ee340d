/*
 * Handler signature that passes a STUNandTURNData itself as the second argument.
 */
using UCServerConnector.Model;

namespace UCServerConnector
{
	public delegate void STUNandTURNConfigChangedEvent(object sender, STUNandTURNData e);
}
