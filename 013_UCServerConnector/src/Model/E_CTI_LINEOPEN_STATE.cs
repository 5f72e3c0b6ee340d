/*
 * Line open states on a long base, numbered 0 to 4; Disconnected is the default.
 */
namespace UCServerConnector.Model
{
	public enum E_CTI_LINEOPEN_STATE : long
	{
		Disconnected,
		Closed,
		Open,
		OpenNoPhoneConnected,
		OpenNoPBXConnection
	}
}
