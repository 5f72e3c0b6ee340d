/*
 * Contract for a byte transport: callers connect, start processing so received bytes reach the
 * data sink, may switch to TLS with PrepareStartTLS then StartTLS, send bytes, and query status,
 * last error, error source and ports.
 */
using System;
using System.Net.Sockets;
using Jallavik.Shared.Common;

namespace ENetCLRLib
{
    
    public interface ITransportLayer
    {
        ITransportLayerDataSink dataSink { get; set; }
        long Connect();
        long Disconnect();
        long StartProcessing();
        long StopProcessing();

        long PrepareStartTLS(bool bEnable);
        long StartTLS(bool bValidateCert);
        long Send(byte[] data);

        string GetLastErrorString();
        E_ERRORSOURCE GetErrorSource();
        E_STATUSTYP GetStatus();
        DateTime GetDateLastCommandSend();

        bool UseTLS { get; }
        int LocalPort { get; }
        int RemotePort { get; }
    }
}
