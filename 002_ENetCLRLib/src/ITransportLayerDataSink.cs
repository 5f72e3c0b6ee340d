/*
 * Pairs a receiver of inbound byte chunks with its transport, and declares a socket-disconnect
 * callback signature.
 */
using System;

namespace ENetCLRLib
{
    public delegate void TCPDisconnectHandler(object sender, System.Net.Sockets.Socket TcpSocket);

    public interface ITransportLayerDataSink
    {
        ITransportLayer transportLayer { get; set; }
        Boolean OnData(byte[] data);
    }
}
