/*
 * Handler signature pairing a sender object with LocationChangeArgs.
 */
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
	public delegate void CtiLocationEvent(object o, LocationChangeArgs e);
}
