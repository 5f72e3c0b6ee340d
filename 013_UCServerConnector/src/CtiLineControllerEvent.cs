/*
 * Handler signature pairing a sender object with LineChangeArgs.
 */
using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	public delegate void CtiLineControllerEvent(object o, LineChangeArgs e);
}
