/*
 * Runs a receive loop over one connected socket: Listen starts an asynchronous read into a shared
 * 8192-byte buffer, and OnDataReceived completes it through ReceiveCallback, copies the bytes to
 * the data sink and calls Listen again. Reads go through the plain socket until SetSslStream
 * switches them to an SslStream. PrepareStartTLS(true) stops the loop after a delivered read so
 * the TLS handshake can use the socket alone. A zero-byte read or a receive failure sets the stop
 * flag and raises DisconnectTCP; StopReceive only sets that flag, and the next completion then
 * returns without reading.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;


namespace ENetCLRLib
{
    using System.Security.Cryptography.X509Certificates;

    internal class TCP_Listener
    {
        #region Logginghandling

        // Initializing Logging
        static private NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        #endregion

        #region Private Fields

        //Thread signal.
        private volatile bool       m_StopReceiveThread;
        /// <summary>
        /// Set by PrepareStartTLS(true) and cleared by PrepareStartTLS(false) or SetSslStream;
        /// while set, OnDataReceived still delivers data but does not start another read.
        /// </summary>
        private volatile bool       m_SuspendListen;

        private IAsyncResult        m_asynResult;

        private Socket              m_TcpSocket;
        private SslStream           m_SslStream;
        /// <summary>
        /// Selects the read path in both Listen and ReceiveCallback; only SetSslStream sets it, and
        /// nothing in this class clears it.
        /// </summary>
        private bool                m_bUseTLS;

        /// <summary>
        /// Set by the owner before Listen; every non-empty read is handed to its OnData, and the
        /// Boolean it returns is ignored.
        /// </summary>
        private ITransportLayerDataSink m_DataSink;

        #endregion

        #region Eventhandler

        /// <summary>
        /// Raised from RaiseOnDisconnect on whichever thread found the loss, which can be an I/O
        /// completion thread still holding _syncroot when called from ReceiveCallback or Listen.
        /// </summary>
        public event TCPDisconnectHandler DisconnectTCP;

        #endregion

        #region Public Properties

        public bool UseTLS
        {
            get
            {
                return m_bUseTLS;
            }
        }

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

        #region Events

        /// <summary>
        /// Serializes Listen, ReceiveCallback and GetLogInfo, so starting a read, ending one and
        /// reading socket details never overlap.
        /// </summary>
        private object _syncroot;
        /// <summary>
        /// Created on the first Listen and reused for every later read, so each read completes in
        /// OnDataReceived.
        /// </summary>
        private AsyncCallback ReceivingData;

        #endregion
        #region Contructor/Destructor

        /// <summary>
        /// Does not start reading: the owner sets dataSink and then calls Listen. TLS starts off.
        /// </summary>
        internal TCP_Listener(Socket tcpSocket)
        {
            _syncroot = new object();
            m_bUseTLS = false;
            m_TcpSocket = tcpSocket;
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("TcpListner Constructor: {0}", GetLogInfo());
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Always returns 0. With true, the loop stops after the next completed read; with false, a
        /// pending pause is cancelled and the read it held back is started at once.
        /// </summary>
        public long PrepareStartTLS(bool bEnable)
        {
            if (bEnable)
            {
                m_SuspendListen = true; // no more listen until TLS starts
            }
            else
            {
                if (m_SuspendListen)
                {
                    m_SuspendListen = false;
                    Listen();
                }
            }
            return 0;
        }

        /// <summary>
        /// Called after the handshake has succeeded on the socket; reading resumes immediately, and
        /// from now on all data comes through the SSL stream.
        /// </summary>
        public void SetSslStream(SslStream sslStream)
        {
            m_SslStream = sslStream;
            m_bUseTLS = true;
            m_SuspendListen = false;
            Listen();
        }


        // StopReceive - Set flag to true to stop the receiving thread.
        public void StopReceive()
        {
            // A read already in progress is not cancelled; its completion sees the flag at the top
            // of OnDataReceived and returns without ending the read or starting another.
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("Signaling Listener to stop processing: {0}", GetLogInfo());
            }
            
            // Just to keep everything under control
            m_StopReceiveThread = true;
        }

        #endregion

        #region Callbacks

        /// <summary>
        /// Kick Off Listener for next parcket
        /// </summary>
        public void Listen()
        {
            // Holding _syncroot keeps a new read from starting while ReceiveCallback is still
            // ending the previous one.
            lock (_syncroot)
            {
                if(m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("ListenMethod {0}", GetLogInfo());
                }
                if (ReceivingData == null)
                {
                    ReceivingData = new AsyncCallback(OnDataReceived);
                }
                try
                {
                    // Both paths read into the same buffer from offset 0, so each completion's
                    // bytes start at index 0.
                    if (m_bUseTLS)
                    {
                        m_asynResult = m_SslStream.BeginRead(m_DataBuffer, 0, m_DataBuffer.Length, ReceivingData, null);
                    }
                    else
                    {
                        m_asynResult = m_TcpSocket.BeginReceive(m_DataBuffer, 0, m_DataBuffer.Length, SocketFlags.None, ReceivingData, null);
                    }
                }
                catch (Exception ex)
                {
                    // A failure to start the read is reported as a lost connection instead of
                    // being thrown to the caller, which may be an I/O completion thread.
                    m_Log.DebugException("ListenMethod Error", ex);
                    RaiseOnDisconnect(m_TcpSocket);
                }
            }
        }

        /// <summary>
        /// Raise Disconnect Event
        /// </summary>
        /// <param name="tcpSocket"></param>
        private void RaiseOnDisconnect(Socket tcpSocket)
        {
            // Dropping the buffer and setting the stop flag before the handler runs means that a
            // read completion caused by a handler closing the socket returns at OnDataReceived's
            // first check.
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("RaiseOnDisconnect: {0}", GetLogInfo(tcpSocket));
            }
            m_DataBuffer = null;
            m_StopReceiveThread = true;
            // Copying the event to a local keeps a handler removed between the null check and the
            // call from causing a null invocation.
            TCPDisconnectHandler handler = DisconnectTCP;
            if (handler != null)
            {
                handler(this, tcpSocket);
            }
        }

        /// <summary>
        /// Received Data
        /// </summary>
        /// <param name="asyn"></param>
        public void OnDataReceived(IAsyncResult asyn)
        {
             // Returning here skips EndReceive or EndRead, so any read completing after
             // StopReceive or a disconnect is dropped.
             if (m_StopReceiveThread)
             {
                 return;
             }
             if (m_Log.IsDebugEnabled)
             {
                 m_Log.Debug("OnDataReceived: {0}", GetLogInfo());
             }
           try
            {

                // A result of 0 means the peer closed, a socket error was reported, or
                // ReceiveCallback already raised a disconnect; only in that last case is the stop
                // flag already set, so the branch below does not raise a second time.
                int bytesRead = ReceiveCallback(asyn);
                // Taken before the data is handed on: a PrepareStartTLS(true) made while OnData
                // runs applies to the next read (the answer to the StartTLS request).
                bool bSuspendListen = m_SuspendListen;

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("Reveiving {0} bytes {1}", bytesRead, GetLogInfo());
                }

                // Copying just bytesRead bytes lets the shared buffer be reused by the next read
                // while the sink keeps its own chunk; for example, a 300-byte read becomes a
                // 300-byte array.
                if (bytesRead > 0)
                {
                    // User Transport Layout Data Sink for OnData
                    byte[] data = new byte[bytesRead];
                    Array.Copy(m_DataBuffer, data, bytesRead);

                    m_DataSink.OnData(data);
                }
                else if (!m_StopReceiveThread)
                {
                    // A read of 0 bytes means the peer closed the connection.
                    RaiseOnDisconnect(m_TcpSocket);
                }

                // Continue listening
                if (!m_StopReceiveThread)
                {
                    // When the snapshot showed a pause, no read is started; SetSslStream or
                    // PrepareStartTLS(false) restarts the loop later.
                    if (!bSuspendListen)
                    {
                        Listen();
                    }
                }
                else
                {
                    // Reached after a stop or disconnect; the buffer is released because no
                    // further read will use it.
                    m_DataBuffer = null;
                }

            }
            catch (Exception ex)
            {
                // Any failure here, including an exception thrown by the sink's OnData, ends the
                // loop and reports the connection as lost.
                m_StopReceiveThread = true;
                m_Log.ErrorException("Error on Data Receiving", ex);
                RaiseOnDisconnect(m_TcpSocket);
            }
        }

        /// <summary>
        /// Each read is bounded by 8192 bytes, so a larger message reaches the sink over several
        /// OnData calls, and because TCP is a byte stream one call can also carry parts of several
        /// messages.
        /// </summary>
        private byte[] m_DataBuffer = new byte[8192];

        /// <summary>
        /// Received MesagesSink Data Event
        /// </summary>
        /// <param name="asyncResult"></param>
        /// <returns></returns>
        int ReceiveCallback(IAsyncResult asyncResult)
        {
            // Returns the byte count of the finished read, or 0 when it could not be completed.
            lock (_syncroot)
            {
                //Now get the number of bytes received, if they are more then 0 then we have some remote client connected.
                SocketError socketError = SocketError.Success;
                int bytesRead = 0;

                try
                {
                    socketError = SocketError.Success;
                    // Must match the path Listen used to start the read, since the pending result
                    // belongs to either the SslStream or the socket.
                    if (m_bUseTLS)
                    {
                        bytesRead = m_SslStream.EndRead(asyncResult);
                    }
                    else
                    {
                        // Can't read fron an closed socket, and sometime the socket no longer exist.
                        if (m_TcpSocket.Connected)
                        {
                            // This overload reports socket errors through socketError instead of
                            // throwing and then yields 0 bytes, which OnDataReceived treats as a
                            // closed connection after the warning below.
                            bytesRead = m_TcpSocket.EndReceive(asyncResult, out socketError);
                        }
                        else
                        {
                            // The stop flag is set before raising the disconnect, so
                            // OnDataReceived's zero-byte branch does not raise it again for the
                            // same result.
                            socketError = SocketError.NotConnected;
                            m_StopReceiveThread = true;
                            RaiseOnDisconnect(m_TcpSocket);
                        }

                        if (socketError != SocketError.Success)
                        {
                            m_Log.Warn("ReceiveCallback - Socket has error: [{0}] {1}", socketError, GetLogInfo());
                        }
                    }

                }
                catch (Exception ex)
                {
                    m_Log.ErrorException("Error on ReceiveCallback: SocketError=" + socketError.ToString(), ex);
                    m_StopReceiveThread = true; // let thread end by itself
                    RaiseOnDisconnect(m_TcpSocket);
                }
                return bytesRead;
            }
        }

        #endregion
        #region Helpers

        /// <summary>
        /// Describes the given socket, or m_TcpSocket when none is given, by handle, remote and
        /// local endpoint, TLS flag and connected state. It returns an empty string when there is
        /// no socket, and turns any exception while reading the socket into a short message, so
        /// logging calls do not throw from here.
        /// </summary>
        private string GetLogInfo(Socket tcpSocket = null)
        {
            try
            {
                lock (_syncroot)
                {
                    String sLocalInfo;
                    String sRemoteInfo;

                    sLocalInfo = String.Empty;
                    sRemoteInfo = String.Empty;

                    if (tcpSocket == null)
                    {
                        tcpSocket = m_TcpSocket;
                    }

                    if (tcpSocket != null)
                    {
                        // Endpoints that are not IP endpoints leave their part of the text empty.
                        if (tcpSocket.LocalEndPoint != null)
                        {
                            var localEndPoint = tcpSocket.LocalEndPoint as IPEndPoint;
                            if (localEndPoint != null)
                            {
                                sLocalInfo = String.Format("[Local:{0}/{1}]", localEndPoint.Address, localEndPoint.Port);
                            }
                        }
                        if (tcpSocket.RemoteEndPoint != null)
                        {
                            var remoteEndPoint = tcpSocket.RemoteEndPoint as IPEndPoint;
                            if (remoteEndPoint != null)
                            {
                                sRemoteInfo = String.Format("[Remote:{0}/{1}]", remoteEndPoint.Address,remoteEndPoint.Port);
                            }
                        }

                        bool bConnected = tcpSocket.Connected;
                        return String.Format("[Handle:{0}] {1}-{2} (TLS={3}) (CON={4})", tcpSocket.Handle, sRemoteInfo,
                                             sLocalInfo, m_bUseTLS, bConnected);
                    }
                    return string.Empty;
                }
            }
            catch (Exception ex)
            {
                return String.Format(" no socket information available: {0}", ex.Message);
            }
        }

        #endregion
    }
}
