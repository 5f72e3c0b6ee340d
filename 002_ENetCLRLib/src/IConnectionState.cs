/*
 * Declares the connect and disconnect event signatures, each passing a ConnectionStateEventArgs,
 * and an interface through which a transport exposes both events.
 */
namespace ENetCLRLib
{
    public delegate void ConnectHandler(object sender, ConnectionStateEventArgs argument);
    public delegate void DisconnectHandler(object sender, ConnectionStateEventArgs argument);

    public interface IConnectionState
    {
        /// <summary>
        /// all Event handling for Connectstate changes
        /// </summary>
        event ConnectHandler ConnectEvent;
        event DisconnectHandler DisconnectEvent;

    }
}
