/*
 * Client-side TCP transport: Connect opens a blocking socket to the configured IP address and
 * port, StartProcessing attaches a TCP_Listener that pushes received bytes to the data sink, and
 * Send writes synchronously through the socket or, after StartTLS, through an SslStream. The
 * status field gates Connect and Send and decides whether a listener-reported loss is acted on.
 * Two teardown paths share m_socketLockObject: Disconnect closes the socket without raising an
 * event and ends in DISCONNECTED, while a loss found by the listener closes it, sets CLOSED and
 * raises DisconnectEvent. Each event handler is called separately, on its own thread when its
 * target requires it.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;

using Jallavik.Shared.Common;

namespace ENetCLRLib
{

    public class TransportLayer_TCP : ITransportLayer, IConnectionState
    {
        #region Logginghandling

        // Initializing Logging
        static private NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        #endregion

        #region private Fields

        /// <summary>
        /// Created by StartTLS and cleared by either teardown path; whenever it is non-null, Send
        /// writes through it instead of the socket.
        /// </summary>
        private SslStream m_SslStream;
        /// <summary>
        /// Wraps the socket for the SslStream, which is created to leave this inner stream open.
        /// </summary>
        private NetworkStream m_NetworkStream;
        private ITransportLayerDataSink m_DataSink;
        /// <summary>
        /// Set by StartTLS before the handshake and read by ValidateServerCertificate during it.
        /// </summary>
        private bool m_bValidateCertRequired;

        #endregion

        #region protected Fields

        /// <summary>
        /// Connect and Send proceed only from a status other than, respectively equal to, CONNECTED
        /// or TLSCONNECTED, and the listener's loss report is acted on only in those two states.
        /// </summary>
        protected E_STATUSTYP m_eStatus = E_STATUSTYP.DISCONNECTED;
        protected E_ERRORSOURCE m_eErrorSource;
        protected Socket m_TcpSocket = null;
        
        protected string m_sLastError;
        /// <summary>
        /// Guards socket creation in Connect and socket teardown in both Disconnect and the
        /// listener disconnect handler, so the two paths never dispose the socket at the same time.
        /// </summary>
        protected object m_socketLockObject = new object();

        /// <summary>
        /// Replaced on each StartProcessing; StopProcessing unhooks it but keeps the reference,
        /// which PrepareStartTLS and StartTLS still use.
        /// </summary>
        internal TCP_Listener m_Listener = null;

        /// <summary>
        /// Last ports read from the socket, kept so that the properties still report them after the
        /// socket is gone.
        /// </summary>
        private int m_nLocalPort = 0;
        private int m_nRemotePort = 0;

        protected UCAddressInformation m_UCAddressInformation = new UCAddressInformation();

        #endregion

        #region Eventhandling

        public event ConnectHandler ConnectEvent;
        public event DisconnectHandler DisconnectEvent;

        public ITransportLayerDataSink dataSink
        {
            get
            {
                return m_DataSink;
            }
            set
            {
                m_DataSink = value;
            }
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// True only once StartTLS has handed its stream to the listener.
        /// </summary>
        public bool UseTLS 
        { 
            get
            {
                return ((m_Listener != null) && (m_Listener.UseTLS));
            }
        }

        public int LocalPort 
        { 
            get
            {
                // Refreshes the cached port while the socket has an IP endpoint. If reading it
                // throws, the cache resets to 0; with no socket, the last value is returned.
                try
                {
                    if (m_TcpSocket != null)
                    {
                        var localEndPoint = m_TcpSocket.LocalEndPoint as IPEndPoint;
                        if (localEndPoint != null)
                        {
                            m_nLocalPort = localEndPoint.Port;
                        }
                    }
                }
                catch (Exception ex)
                {
                    m_Log.DebugException("Error retrieving TcpSocket.LocalPort", ex);
                    m_nLocalPort = 0;
                }
                return m_nLocalPort;
            }
        }

        public int RemotePort 
        { 
            get
            {
                // Same caching as LocalPort: the last known remote port survives teardown, and an
                // exception resets it to 0.
                try
                {
                    if (m_TcpSocket != null)
                    {
                        var remoteEndPoint = m_TcpSocket.RemoteEndPoint as IPEndPoint;
                        if (remoteEndPoint != null)
                        {
                            m_nRemotePort = remoteEndPoint.Port;
                        }
                    }
                }
                catch (Exception ex)
                {
                    m_Log.DebugException("Error retrieving TcpSocket.RemotePort", ex);
                    m_nRemotePort = 0;
                }
                return m_nRemotePort;
            }
        }

        #endregion

        #region Contructor / Destructor

        public TransportLayer_TCP(UCAddressInformation ucAddressInformationIN)
        {
            // A port of 0 or below is replaced by Constants.UCServerDefaultPort before the address
            // information is stored.
            if (ucAddressInformationIN.iPort <= 0)
            {
                ucAddressInformationIN.iPort = Constants.UCServerDefaultPort;
            }
            m_UCAddressInformation = ucAddressInformationIN;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Constructor for Transport Layer ([{0}])", m_UCAddressInformation.GetInfoForLog());
        }

        public TransportLayer_TCP(string sHostIPAddress, int iPortnumber = Constants.UCServerDefaultPort)
        {
            // As in the other constructor, a port of 0 or below falls back to the default port.
            if (iPortnumber <= 0)
            {
                iPortnumber = Constants.UCServerDefaultPort;
            }
            m_UCAddressInformation.sIPAddress = sHostIPAddress;
            m_UCAddressInformation.iPort = iPortnumber;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Constructor for Transport Layer ([{0}])", m_UCAddressInformation.GetInfoForLog());
                
        }

        #endregion

        #region Public Methods

        public DateTime GetDateLastCommandSend()
        {
            // Holds DateTime.MinValue until the first successful Send; after that, values are UTC.
            return m_dtLastCommandSend;
        }

        public string GetLastErrorString()
        {
            return m_sLastError;
        }

        public E_ERRORSOURCE GetErrorSource()
        {
            return m_eErrorSource;
        }

        public E_STATUSTYP GetStatus()
        {
            return m_eStatus;
        }

        #endregion

        #region Eventhandler

        /// <summary>
        /// Calls each subscriber separately, so a handler that throws is logged and the rest still
        /// run. A handler whose target is an ISynchronizeInvoke that needs it is run through
        /// Invoke, which blocks this thread until the target's thread has run it.
        /// </summary>
        protected void RaiseOnDisconnect(ConnectionStateEventArgs e)
        {
            DisconnectHandler handler = DisconnectEvent;
            if (handler != null)
            {
                // Check if its a synchronize invoke. If so execute it in the mainthread
                foreach (DisconnectHandler item in handler.GetInvocationList())
                {
                    var synchronizeInvoke = item.Target as ISynchronizeInvoke;
                    try
                    {
                        if ((synchronizeInvoke != null) && (synchronizeInvoke.InvokeRequired))
                        {
                            synchronizeInvoke.Invoke(item, new object[] { this, e });
                        }
                        else
                        {
                            item(this, e);
                        }
                    }
                    catch (Exception ex)
                    {
                        m_Log.ErrorException("Error:",ex);
                    }

                }
            }
        }

        /// <summary>
        /// Delivers to each handler and marshals it in the same way as RaiseOnDisconnect.
        /// </summary>
        protected void RaiseOnConnect(ConnectionStateEventArgs e)
        {
            ConnectHandler handler = ConnectEvent;
            if (handler != null)
            {
                // Check if its a synchronize invoke. If so execute it in the mainthread
                foreach (ConnectHandler item in handler.GetInvocationList())
                {
                    var synchronizeInvoke = item.Target as ISynchronizeInvoke;
                    try
                    {
                        if ((synchronizeInvoke != null) && (synchronizeInvoke.InvokeRequired))
                        {
                            synchronizeInvoke.Invoke(item, new object[] { this, e });
                        }
                        else
                        {
                            item(this, e);
                        }
                    }
                    catch (Exception ex)
                    {
                        m_Log.ErrorException("Error:",ex);
                    }

                }
            }
        }
        #endregion


        #region TLP - ITransportLayer : Connect/Disconnect/Send etc.

        /// <summary>
        /// Connect to Server
        /// </summary>
        /// <returns>returns error code, 0 OK</returns>
        public virtual long Connect()
        {
            // Returns 0 on success or when already connected, the SocketException error code when
            // connecting fails, and -1 for any other failure; reading does not begin until
            // StartProcessing.
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Connect TransportLayer to UCServer ([{0}])", m_UCAddressInformation.GetInfoForLog());

            long lRetCode = 0;

            // only Stau = 0 open then return
            if ((m_eStatus == E_STATUSTYP.CONNECTED) || (m_eStatus == E_STATUSTYP.TLSCONNECTED))
            {
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("TransportLayer Status is [{0}] RETURN. ([{1}])", m_eStatus.ToString(), m_UCAddressInformation.GetInfoForLog());
                return lRetCode;
            }

            lock (m_socketLockObject)
            {
                // Reset before trying, so a failed attempt never leaves a connected status behind.
                m_eStatus = E_STATUSTYP.DISCONNECTED;
                try
                {
                    // IPAddress.Parse accepts only a literal address, so a host name here throws
                    // FormatException and Connect returns -1.
                    var remoteEP = new IPEndPoint(IPAddress.Parse(m_UCAddressInformation.sIPAddress), m_UCAddressInformation.iPort);

                    m_TcpSocket = new Socket(remoteEP.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
                    // Blocks the caller, while m_socketLockObject is held, until the connection is
                    // made or fails.
                    m_TcpSocket.Connect(remoteEP);

                    m_eStatus = E_STATUSTYP.CONNECTED;

                    m_UCAddressInformation.bIsValid = true;
                    RaiseOnConnect(new ConnectionStateEventArgs(m_sLastError,m_UCAddressInformation));
                }
                catch (SocketException ex)
                {
                    m_Log.InfoException("Socket connect error:",ex);
                    lRetCode = ex.ErrorCode;
                    m_sLastError = ex.Message;
                    m_UCAddressInformation.bIsValid = false;
                    // Disconnect takes m_socketLockObject again on the same thread; lock is
                    // re-entrant, so this call does not deadlock.
                    Disconnect();
                }
                catch (Exception ex)
                {
                    m_Log.ErrorException("Error:",ex);
                    lRetCode = -1;
                    m_sLastError = ex.Message;
                    Disconnect();
                }
            }
            return lRetCode;
        }

        /// <summary>
        /// Close socket and set state.
        /// </summary>
        /// <returns></returns>
        public virtual long Disconnect()
        {
            // Always returns 0, and errors during teardown are only logged. Unlike the listener
            // path, it raises no DisconnectEvent.
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Disconnect Transport Layer ([{0}])", m_UCAddressInformation.GetInfoForLog());

            try
            {
                // StopProcessing runs first and unhooks the listener, so a read completion caused
                // by closing the socket below cannot reach m_Listner_DisconnectEvent.
                m_eStatus = E_STATUSTYP.DISCONNECTING;
                long result = StopProcessing();

                lock (m_socketLockObject)
                {
                    if (m_TcpSocket != null)
                    {
                        try
                        {
                            if (m_Log.IsDebugEnabled)
                                m_Log.Debug("Shutdown Socket [{0}] ([{1}])", result, m_UCAddressInformation.GetInfoForLog());
                            // Shutdown, Close and Dispose are each tried separately, so a failure
                            // in one does not skip the others.
                            m_TcpSocket.Shutdown(SocketShutdown.Both);
                        }
                        catch (Exception ex)
                        {
                            m_Log.DebugException("TcpSocket/Shutdown Exception:", ex);
                        }
                    }
                    if (m_TcpSocket != null)
                    {
                        try
                        {
                            if (m_Log.IsDebugEnabled)
                                m_Log.Debug("Close Socket [{0}] ([{1}])", result, m_UCAddressInformation.GetInfoForLog());
                            m_TcpSocket.Close();
                        }
                        catch (Exception ex)
                        {
                            m_Log.DebugException("TcpSocket/Close Exception:", ex);
                        }
                    }

                    if (m_TcpSocket != null)
                    {
                        if (m_Log.IsDebugEnabled)
                            m_Log.Debug("Dispose Socket [{0}] ([{1}])", result, m_UCAddressInformation.GetInfoForLog());
                        m_TcpSocket.Dispose();
                        m_TcpSocket = null;
                    }
                    // The streams are dropped rather than closed, because the socket beneath them
                    // has already been closed above.
                    m_SslStream = null;
                    m_NetworkStream = null;
                }
                m_eStatus = E_STATUSTYP.DISCONNECTED;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
            }
            return 0;
        }

        /// <summary>
        /// Must follow a successful Connect, because the listener takes m_TcpSocket as it is now.
        /// dataSink is copied at this point, so a sink set later does not reach the listener.
        /// Returns 0 or -1.
        /// </summary>
        public long StartProcessing()
        {

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Create and Start Listener ([{0}])", m_UCAddressInformation.GetInfoForLog());

            long lRetCode = 0;

            try
            {
                m_Listener = new TCP_Listener(m_TcpSocket);
                m_Listener.DisconnectTCP += m_Listner_DisconnectEvent;
                m_Listener.dataSink = dataSink;
                m_Listener.Listen(); 
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:",ex);
                lRetCode = -1;
                m_sLastError = ex.Message;
                StopProcessing();
            }
            return lRetCode;
        }


        public long StopProcessing()
        {
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Disconnect Transport Layer ([{0}])", m_UCAddressInformation.GetInfoForLog());


            long lRetCode = 0;
            try
            {
                if (m_Listener != null)
                {
                    m_Listener.DisconnectTCP -= m_Listner_DisconnectEvent;
                    m_Listener.StopReceive();
                }
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
            }
            return lRetCode;
        }



        /// <summary>
        /// Requires StartProcessing first, since m_Listener is used without a null check. Passing
        /// true before sending the request that leads into StartTLS makes the listener stop after
        /// the reply, so the handshake has the socket to itself.
        /// </summary>
        public virtual long PrepareStartTLS(bool bEnable)
        {
            return m_Listener.PrepareStartTLS( bEnable);
        }

        public virtual long StartTLS(bool bValidateCert)
        {
            m_bValidateCertRequired = bValidateCert;
            // The handshake runs synchronously on the caller's thread over the plain socket, while
            // the listener has no read pending.
            m_NetworkStream = new NetworkStream(m_TcpSocket);
            m_SslStream = new SslStream(m_NetworkStream, true, ValidateServerCertificate);
            try
            {
                // The server certificate is checked against sHostName, not the IP address used to
                // connect; ValidateServerCertificate decides whether a mismatch is fatal.
                m_SslStream.AuthenticateAsClient(m_UCAddressInformation.sHostName);
            }
            catch (AuthenticationException e)
            {
                m_Log.ErrorException("SSL AuthenticateAsClient failed", e);
                // On failure, -1 is returned and the listener is not resumed.
                return -1;
            }
            catch(Exception e)
            {
                m_Log.ErrorException("SSL AuthenticateAsClient failed", e);
                return -1;
            }
            // Resuming the listener only after a successful handshake keeps it from reading TLS
            // records as plain data.
            m_Listener.SetSslStream(m_SslStream);
            return 0;
        }

        #endregion 

        #region IO Funktions

        private DateTime m_dtLastCommandSend = DateTime.MinValue;
        /// <summary>
        /// Send data over socket.
        /// </summary>
        /// <param name="data">Data to send</param>
        public virtual long Send(byte[] data)
        {
            // A null buffer counts as sent, and 0 is returned.
            if (data == null)
            {
                return 0;
            }
            var length = data.Length;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Sending Data to UCServer: [{0}] bytes ([{1}])", length, m_UCAddressInformation.GetInfoForLog());

            // Returns 1, not -1, when not connected, with the reason stored in m_sLastError.
            if ((m_eStatus != E_STATUSTYP.CONNECTED) && (m_eStatus != E_STATUSTYP.TLSCONNECTED))
            {
                m_sLastError = "Can't send TransportLayer is " + m_eStatus;
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("Can't send: TransportLayer is [{0}] ([{1}])", m_eStatus, m_UCAddressInformation.GetInfoForLog());
                return 1;
            }

            try
            {
                int nSentData = 0;
                if (m_SslStream != null)
                {
                    // SslStream.Write either writes the whole buffer or throws, so its count is
                    // taken as the full length. Socket.Send can report fewer bytes, which is only
                    // logged, and 0 is still returned.
                    m_SslStream.Write(data);
                    nSentData = data.Length;
                }
                else
                {
                    nSentData = m_TcpSocket.Send(data);
                }
                if (nSentData != data.Length)
                {
                    m_Log.Warn("Not all Data send get [{0}] <-> Send [{1}] - ([{2}])",data.Length,nSentData,m_UCAddressInformation.GetInfoForLog());
                }
                m_dtLastCommandSend = DateTime.UtcNow;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error sending data to UCServer", ex);
                m_sLastError = ex.Message;
                return -1;
            }

            return 0;
        }


        #region Eventhandler TransportLayerDisconnect

        /// <summary>
        /// Runs on the thread where the listener found the loss, possibly while the listener holds
        /// its own lock. It acts only in a connected status, so a loss after Disconnect or a
        /// repeated report is ignored. It closes the socket as Disconnect does, stops and detaches
        /// the listener, and raises DisconnectEvent.
        /// </summary>
        protected void m_Listner_DisconnectEvent(object sender, Socket TcpSocket)
        {
            if ((m_eStatus != E_STATUSTYP.TLSCONNECTED) && (m_eStatus != E_STATUSTYP.CONNECTED))
                {
                    return;
                }

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("Disconnect Event from Listner ([{0}])", m_UCAddressInformation.GetInfoForLog());

                try
                {
                    lock (m_socketLockObject)
                    {
                        if (m_TcpSocket != null)
                        {
                            try
                            {
                                if (m_Log.IsDebugEnabled)
                                    m_Log.Debug("Shutdown Socket ([{0}])", m_UCAddressInformation.GetInfoForLog());
                                m_TcpSocket.Shutdown(SocketShutdown.Both);
                            }
                            catch (Exception ex)
                            {
                                m_Log.DebugException("TcpSocket/Shutdown Exception:", ex);
                            }
                        }
                        if (m_TcpSocket != null)
                        {
                            try
                            {
                                if (m_Log.IsDebugEnabled)
                                    m_Log.Debug("Close Socket ([{0}])", m_UCAddressInformation.GetInfoForLog());
                                m_TcpSocket.Close();
                            }
                            catch (Exception ex)
                            {
                                m_Log.DebugException("TcpSocket/Close Exception:", ex);
                            }
                        }
                        if (m_TcpSocket != null)
                        {
                            if (m_Log.IsDebugEnabled)
                                m_Log.Debug("Socket dispose");
                            m_TcpSocket.Dispose();
                            m_TcpSocket = null;
                        }
                        m_SslStream = null;
                        m_NetworkStream = null;
                    }

                    m_UCAddressInformation.bIsValid = false;
                    // CLOSED marks a loss the caller did not request; Connect still accepts this
                    // status and opens a new socket.
                    m_eStatus = E_STATUSTYP.CLOSED;
                    m_Listener.StopReceive();
                    // Detaching the sink leaves the stopped listener with no reference to it.
                    m_Listener.dataSink = null;
                    RaiseOnDisconnect(new ConnectionStateEventArgs("Disconnected", m_UCAddressInformation));
                }
                catch (Exception ex)
                {
                    m_Log.ErrorException("!!! Fehler", ex);
                }

        }
        #endregion


        /// <summary>
        /// Accepts a certificate with no policy errors. Otherwise it records the errors in
        /// m_sLastError and accepts, with a warning, only when StartTLS was called with
        /// bValidateCert false. Rejecting makes AuthenticateAsClient throw, so StartTLS returns -1.
        /// </summary>
        public bool ValidateServerCertificate(
          object sender,
          X509Certificate certificate,
          X509Chain chain,
              SslPolicyErrors sslPolicyErrors)
        {
            if (sslPolicyErrors == SslPolicyErrors.None)
            {
                return true;
            }
            m_sLastError = "The server certificate is not valid: " + sslPolicyErrors.ToString();

            if (!m_bValidateCertRequired)
            {
                m_Log.Warn("Certificate error ({0}) will be ignored", sslPolicyErrors);
                return true ;
            }
            m_Log.Error("Certificate error: ({0})", sslPolicyErrors);
            return false;
        }

        #endregion
    }
}
