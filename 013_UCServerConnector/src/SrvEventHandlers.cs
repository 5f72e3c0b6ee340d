using ENetCLRLib;

namespace UCServerConnector
{
	///<summary>
	///Ereignishandler für ENetSrvConnect.OnConnected
  /// Dieser Handler wird aufgerufen, nachdem erfolgreich eine Verbindung hergestellt werden konnte
  ///Auf Event-Argument soll nicht zugriffen werden, da Basis in Unmanageted Bereich liegt
	/// </summary>
	public delegate void SrvConnectHandler(object sender, ConnectionStateEventArgs argument);

	///<summary>
	///Ereignishandler für ENetSrvConnect.OnDisconnected
  /// Dieser Handler wird aufgerufen, nachdem Verbindung zu UCServer verloren ging
  ///Auf Event-Argument soll nicht zugriffen werden, da Basis in Unmanageted Bereich liegt
	/// </summary>
	public delegate void SrvDisconnectHandler(object sender, ConnectionStateEventArgs argument);
}
