using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	///<summary>
	///	Callbackdelegate zum Abfangen der AV-Events
	///</summary>
	public delegate void AVCallChangedEvent(object sender, AVCallEventArgs e);
}
