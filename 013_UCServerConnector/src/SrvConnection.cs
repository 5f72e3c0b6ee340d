/*
 * Holds one client connection to a UC server and drives its setup, its use and its teardown.
 * Connect resolves the address if needed, opens a TCP transport, stacks ASN.1 framing and a ROSE
 * protocol object on top of it, and then runs, in this order, version negotiation, optional
 * StartTLS and client authentication, before starting a keep-alive timer. Logon and Logoff use the
 * same protocol object later. Negotiation stores the server authentication string that
 * SetClientAuthentication and the encrypted Logon variants use as key input, so it must succeed
 * before either of them. Stop tears the stack down from the timer to the transport; every failure
 * path after the transport exists, Dispose and the transport's disconnect event all reach it.
 * Results are long codes, and the text and source of the last failure are left in sLastErrorString
 * and eErrorSource.
 */
using System;
using System.Collections.Generic;
using System.Net.Sockets;
using System.Security.Principal;
using System.Text;
using System.Threading;
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;
using UCServerConnector.Model;

namespace UCServerConnector
{
    /// <summary>
    /// The SrvConnection class provides a TransportLayer Connection and can operate over a secured data transport (TLS/SSL)
    /// The connection provides direct access to the proxy protocol functionality.
    /// </summary>
    public class SrvConnection : IDisposable
    {
        /// <summary>
        /// reflects the current ENETCTIVERSION encapsulated in this UCServerConnector
        /// </summary>
        private const ENETCTIVERSION _ENetCtiVersionCurrent = ENETCTIVERSION.V500;
        /// <summary>
        /// Keep-alive period in milliseconds: once the timer runs, one keep-alive PDU goes out
        /// every 30 seconds.
        /// </summary>
        private const int iTimeOutCheckIntervall = 30000;
        /// <summary>
        /// Delay before the first keep-alive tick, so the first PDU is sent 30 seconds after
        /// SessionKeepAlive(true).
        /// </summary>
        private const int iTimeOutCheckStartIntervall = 30000;
        private const int iKeepAliveAfterSecIdle = 30;

        /// <summary>
        /// flag for server to server communication
        /// once set to true, communication activity from potential clients is not recognized by the server
        /// </summary>
        private bool _bServer2ServerCommunication;

        /// <summary>
        /// Set by NegotiateServerConnection only after its argument checks pass. It decides which
        /// optional parameters are sent and whether AnonymousUsername returns a value.
        /// </summary>
        private bool _bUseAnonymousLogin;
        /// <summary>
        /// Hint data sent with an anonymous negotiation; it is stored together with the flag it
        /// belongs to.
        /// </summary>
        private string _sAnonymousHintData = string.Empty;
        /// <summary>
        /// One logger shared by all instances; messages pass through FormatLogMessage so that each
        /// line carries this connection's ids and address.
        /// </summary>
        private static readonly NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Keep-alive timer, null whenever keep-alive is off. SessionKeepAlive and
        /// KeepAliveTimerDispose both test for null so they neither create a second timer nor
        /// dispose one twice.
        /// </summary>
        private Timer m_keepAliveTimer;

        /// <summary>
        /// Lock object that serialises timer creation, timer disposal and the keep-alive callback,
        /// so a tick cannot run while the timer is being replaced or torn down.
        /// </summary>
        private volatile Object _syncroot;

        /// <summary>
        /// flag used internaly for state information
        /// </summary>
        private bool _useTLS;

        /// <summary>
        /// Server authentication string from the negotiation result, decoded as ASCII. It is the
        /// key input for SetClientAuthentication and for SIMPLE_CRYPT and WINUSER logons, so those
        /// calls need a successful negotiation first.
        /// </summary>
        private string _serverAuthentication;
        /// <summary>
        /// Bottom of the stack. ConnectTransportLayer creates it; it passes received data to
        /// m_asn1Framing and is also cast to IConnectionState to deliver connect and disconnect
        /// events.
        /// </summary>
        private volatile ITransportLayer m_transport;
        /// <summary>
        /// Middle layer between transport and protocol, created in CreateASN1Framing.
        /// </summary>
        private volatile ENetAsnFraming m_asn1Framing;
        /// <summary>
        /// Top of the stack; every negotiation, TLS, authentication, logon, logoff and keep-alive
        /// PDU goes through this object.
        /// </summary>
        private volatile ENetROSEInterfaceROSEImpl m_ROSEprotocol;
        private string m_sUCServerVersion = "";
        private string m_sUCServerProductVersion = "";
        private string m_sUCServerConnectionId = "";

        /// <summary>
        /// Null until CreateASN1Framing has run, so a protocol call made before the transport is
        /// connected has no object to use.
        /// </summary>
        internal ENetROSEInterfaceROSEImpl protocol
        {
            get { return m_ROSEprotocol; }
        }

        /// <summary>
        /// the last protocol error
        /// </summary>
        internal string sLastErrorString;
        /// <summary>
        /// the last error source
        /// </summary>
        internal E_ERRORSOURCE eErrorSource;

        /// <summary>
        /// the current object id from this connection instance
        /// </summary>
        private string m_objectId;
        /// <summary>
        /// Per-instance id, sent to the server as UCNETConnectorConnectionId and used as the tail
        /// of GetConnectionId.
        /// </summary>
        internal String ObjId
        {
            get { return m_objectId; }
        }

        /// <summary>
        /// the current ucserver ip
        /// </summary>
        private UCAddressInformation m_UCAddressInformation;
        /// <summary>
        /// Address the connection uses. The transport's connect event replaces it with the address
        /// that was actually connected.
        /// </summary>
        internal UCAddressInformation ucAddressInformation
        {
            get { return m_UCAddressInformation; }
        }

        private long _serverUMSecurityOption;
        /// <summary>
        /// Security option value the server reported in the last successful negotiation; zero until
        /// one succeeds.
        /// </summary>
        internal long ServerUMSecurityOption
        {
            get { return _serverUMSecurityOption; }
        }

        private long _serverProtocolVersion;
        /// <summary>
        /// Protocol version the server reported in the last successful negotiation; zero until one
        /// succeeds.
        /// </summary>
        public long ServerProtocolVersion
        {
            get { return _serverProtocolVersion; }
        }

        /// <summary>
        /// get date of last command send
        /// only used for internal checks and log outputs
        /// </summary>
        /// <remarks>
        /// stored in TransportLayer
        /// </remarks>
        internal DateTime _dtLastCommandSend
        {
            // Read from the transport, so the value belongs only to the current transport
            // instance; it is DateTime.MinValue before any transport exists.
            get
            {
                if (null != m_transport)
                    return m_transport.GetDateLastCommandSend();
                else
                    return DateTime.MinValue;
            }
        }

        // server presence domains are announced in the optional parameters of the negotiation result
        // the client needs to manage its presence states only per domain and may send only ForwardPresence PDUs
        // matching one of this parameters to the server
        private List<String> _serverPresenceDomains;
        /// <summary>
        /// Null until a negotiation result carries a PRESENCEDOMAINS parameter, so callers must
        /// handle null.
        /// </summary>
        public List<String> ServerPresenceDomains
        {
            get { return _serverPresenceDomains; }
        }

        /// <summary>
        /// Replaces the domain list with the items of a semicolon-separated string; it does not
        /// merge. String.Split keeps empty items, so "a;;b" gives three entries with an empty one
        /// in the middle. The work runs under a lock on the list, so a caller that locks the same
        /// list sees either the old set or the new one.
        /// </summary>
        private void SetPresenceDomainsForServer(String itemList)
        {
            //optional parameters include PresenceDomains as semicolon-separated string

            if (_serverPresenceDomains == null)
                _serverPresenceDomains = new List<String>();

            lock (_serverPresenceDomains)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("SetPresenceDomainsForServer from itemList: [{0}]", itemList));
                }

                _serverPresenceDomains.Clear();
                var domain = itemList.Split(';');
                foreach (var s in domain)
                {
                    _serverPresenceDomains.Add(StringManipulation.ToLowerTrimmedString(s, false));
                }
            }
        }

        /// <summary>
        /// Raised after the transport reports a connection, once the connected address has been
        /// recorded.
        /// </summary>
        public event SrvConnectHandler SrvConnect;
        /// <summary>
        /// Raised after the transport reports a disconnect, and only after Stop has torn the stack
        /// down.
        /// </summary>
        public event SrvDisconnectHandler SrvDisconnect;

        protected virtual void OnSrvConnect(ConnectionStateEventArgs e)
        {
            // The delegate is copied to a local so that a concurrent unsubscribe between the null
            // check and the call cannot lead to invoking null.
            SrvConnectHandler handler = SrvConnect;
            if (handler != null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("Raise OnSrvConnect Event"));
                }
                handler(this, e);
            }
        }

        protected virtual void OnSrvDisconnect(ConnectionStateEventArgs e)
        {
            {
                // Same local-copy pattern as OnSrvConnect, used here for the disconnect event.
                SrvDisconnectHandler handler = SrvDisconnect;
                if (handler != null)
                {
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("Raise OnSrvDisconnect Event"));
                    }
                    handler(this, e);
                }
            }
        }

        /// <summary>
        /// Eventhandling for Disconnect
        /// </summary>
        private void ConnectionState_Disconnect(object sender, ConnectionStateEventArgs argument)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Received ConnectionState_Disconnect Event ({0})", argument.sReason));
            }

            // Stops the timer, framing, protocol and transport before subscribers are told, so
            // their handlers see a connection that is already stopped. Stop also disconnects the
            // transport that raised this event.
            Stop();

            OnSrvDisconnect(argument);
        }

        private void ConnectionState_ConnectEvent(object sender, ConnectionStateEventArgs argument)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Received ConnectionState_ConnectEvent Event ({0})", argument.sReason));
            }

            // Takes the address the transport actually connected to. It replaces the address set
            // at construction or resolved by Connect.
            m_UCAddressInformation = argument.AddressInformation;
            // Only addresses that SrvLocator does not already hold are written back, so repeated
            // connects to a known server do not store it again.
            if (!m_UCAddressInformation.bIsInStorage)
                SrvLocator.InsertOrUpdateUCAddressInformation(m_UCAddressInformation);

            OnSrvConnect(argument);
        }

        /// <summary>
        /// Set from the SERVERBUSYTIMEOUT negotiation parameter; stays 0 when the server sends no
        /// value or a blank one.
        /// </summary>
        public int iServerBusyTimeout { get; private set; }     

        /// <summary>
        /// This value and the two below are reset to empty at the start of each
        /// NegotiateServerConnection and filled only from matching optional parameters, so a failed
        /// negotiation leaves them empty and not holding an earlier server's data.
        /// </summary>
        public string UCServerVersion
        {
            get { return m_sUCServerVersion; }
            private set { m_sUCServerVersion = value; }
        }

        public string UCServerProductVersion
        {
            get { return m_sUCServerProductVersion; }
            private set { m_sUCServerProductVersion = value; }
        }

        public string UCServerConnectionId
        {
            get { return m_sUCServerConnectionId; }
            private set { m_sUCServerConnectionId = value; }
        }

        /// <summary>
        /// On an anonymous login the UCServer will answer with an anonymous username.
        /// This username is returned, otherwise an empty string is returned.
        /// This username can be used on logout to check the correctness of the server answer.
        /// </summary>
        string m_sAnonymousUsername;

        /// <summary>
        /// Returns null, not an empty string, when the last negotiation was not anonymous, even if
        /// a name from an earlier anonymous negotiation is still stored.
        /// </summary>
        public string AnonymousUsername
        {
            get
            {
                if (_bUseAnonymousLogin)
                    return m_sAnonymousUsername;
                else
                    return null;
            }
            private set { m_sAnonymousUsername = value; }
        }

        /// <summary>
        /// Views the transport through its IConnectionState interface so events can be subscribed;
        /// it is null when no transport exists.
        /// </summary>
        internal IConnectionState _TransportLayerConnectionState
        {
            get { return (IConnectionState)m_transport; }
        }

        internal E_STATUSTYP _ConnectionState
        {
            // Reports DISCONNECTED when no transport has been created yet.
            get { return (m_transport != null) ? m_transport.GetStatus() : E_STATUSTYP.DISCONNECTED; }
        }

        /// <summary>
        /// information regarding the client device
        /// </summary>
        E_CLIENTAPPID m_oClientAppId = E_CLIENTAPPID.MOBILE_SDK; // default

        /// <summary>
        /// Sent in SetClientAuthentication; Connect overwrites it with the value the caller passes.
        /// </summary>
        internal E_CLIENTAPPID _ClientAppId
        {
            get { return m_oClientAppId; }
            private set { m_oClientAppId = value; }
        }

        private string m_oClientDeviceId = string.Empty;

        /// <summary>
        /// Sent as ClientDeviceId in negotiation and authentication, but only when it is not blank.
        /// It stays empty unless the device-aware constructor is used.
        /// </summary>
        internal string _ClientDeviceID
        {
            get { return m_oClientDeviceId; }
            private set { m_oClientDeviceId = value; }
        }

        private string m_sClientDeviceName = string.Empty;

        /// <summary>
        /// Sent as ClientDeviceName under the same not-blank rule as the device id.
        /// </summary>
        internal string _ClientDeviceName
        {
            get { return m_sClientDeviceName; }
            private set { m_sClientDeviceName = value; }
        }

        /// <summary>
        /// constructor
        /// </summary>
        private SrvConnection()
        {
            // Created once per instance and never replaced, so every lock on it uses the same
            // object.
            _syncroot = new Object();

            // ObjId comes from a fresh GUID with its dashes removed, so each instance gets its own
            // id.
            m_objectId = StringManipulation.ToLowerTrimmedString(Guid.NewGuid(), false).Replace("-", "");

            _bServer2ServerCommunication = false;   // default

            _ClientAppId = E_CLIENTAPPID.MOBILE_SDK;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Create new SrvConnection"));
            }
        }

        /// <summary>
        /// constructor which inits a new instance of the SrvConnection class
        /// </summary>
        /// <param name="sHostname">ip address to bind to</param>
        /// <param name="iPortnumber">tcp port to bind to</param>
        /// <param name="clientDeviceId">clientDeviceId</param>
        /// <param name="clientDeviceName">clientDeviceName</param>
        internal SrvConnection(string sHostname, int iPortnumber, Guid clientDeviceId, string clientDeviceName)
            : this()
        {
            // Only host and port are written into the address record. Connect and
            // ConnectTransportLayer resolve it through SrvLocator while it is not valid.
            m_UCAddressInformation.sHostName = sHostname;
            m_UCAddressInformation.iPort = iPortnumber;

            // The GUID is stored in string form because that is the form the optional parameters
            // carry.
            _ClientDeviceID = clientDeviceId.ToString();
            _ClientDeviceName = clientDeviceName;
        }

        /// <summary>
        /// constructor which inits a new instance of the SrvConnection class
        /// </summary>
        /// <param name="UCAddressInformation">UCAddressInformation to bind to</param>
        public SrvConnection(UCAddressInformation UCAddressInformation)
            : this()
        {
            // The record is used as given; when it is not valid, Connect resolves it before
            // opening the transport.
            m_UCAddressInformation = UCAddressInformation;
        }

        /// <summary>
        /// Disposing only stops the connection; subscribers to SrvConnect and SrvDisconnect stay
        /// attached.
        /// </summary>
        public void Dispose()
        {
            Stop();
        }

        /// <summary>
        /// Connects this instance of the SrvConnection object to the server.
        /// </summary>
        /// <param name="clientTlsSecurityOption">Flag if a secure communication channel is needed and eventually with validation</param>
        /// <param name="bServer2ServerCommunication">flag for server to server communication</param>
        /// <param name="clientAppId">the client application id</param>
        /// <param name="nSocketTimeoutSec">the connection timeout in seconds (default: 3sec)</param>
        /// <returns>0 on success, otherwise an error value is returned</returns>
        public long Connect(E_TLSSecurityOption clientTlsSecurityOption, Boolean bServer2ServerCommunication, E_CLIENTAPPID clientAppId, int nSocketTimeoutSec = 3)
        {
            // we need to set the flag before connect
            // - otherwise the internal handling may lead to misbehaviour
            _bServer2ServerCommunication = bServer2ServerCommunication;

            // Stored before any protocol call, so SetClientAuthentication later sends this id.
            _ClientAppId = clientAppId;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("TransportLayer connect [clientTlsSecurityOption={0}]", clientTlsSecurityOption));
            }

            // The server is resolved only when the stored address is not yet valid, using the
            // caller's socket timeout. If that fails, the SocketError value itself is returned as
            // the result.
            if (!m_UCAddressInformation.bIsValid)
            {
                SocketError socket;
                if (!SrvLocator.GetUCAddressInformation(ref m_UCAddressInformation, out socket, nSocketTimeoutSec, false))
                {
                    sLastErrorString = m_UCAddressInformation.sLastError;
                    eErrorSource = E_ERRORSOURCE.OTHER;
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage(sLastErrorString));
                    }
                    return (long)socket;
                }
            }

            // Opens the transport and builds the framing and protocol stack on it. Any transport
            // failure comes back here as nonzero and is reduced to -2, with the details kept in
            // sLastErrorString and eErrorSource.
            long lError = ConnectTransportLayer();

            if (0 != lError)
            {
                sLastErrorString = m_transport.GetLastErrorString();
                eErrorSource = m_transport.GetErrorSource();

                lError = -2;

                m_Log.Warn(FormatLogMessage("TransportLayer connection failed: {0} - [{1}]", lError, sLastErrorString));

                Stop();
                return lError;
            }
            else
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("TransportLayer successfully connected - try NegotiateServerConnection"));
                }
            }

            //We must call NegotiateServerConnection immediately after the connection is opened.
            //  We want the negotiation to be transparent.
            //  There is no need to return a negotiation result, as the only way for the UM client to run into
            //  a protocol error is to send the wrong PDU sequence.
            //  The UM client is informed of a protocol error later by a negative result of the appropriate PDU.
            //  We therefore do not instantiate an evaluation function for the negotiation result.

            lError = NegotiateServerConnection(bServer2ServerCommunication, false, null);

            // Negotiation returns a server error detail, a ROSE error code or -1 for a rejected
            // argument; after Stop, the code is passed to the caller unchanged.
            if (0 != lError)
            {
                m_Log.Warn(FormatLogMessage("NegotiateServerConnection failed: [{0}]", lError));

                Stop();
                return lError;
            }

            // Runs after negotiation, so TLS is requested on a negotiated session. CheckStartTLS
            // has already stopped the connection when it fails, so only the code -14 is returned
            // here.
            if (!CheckStartTLS(clientTlsSecurityOption))
                return -14;

            //now send setClientAuthentication

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("try SetClientAuthentication"));
            }

            // Authentication encrypts _serverAuthentication, which the negotiation above sets, so
            // this call cannot move before NegotiateServerConnection.
            lError = SetClientAuthentication(_ClientAppId);

            if (0 != lError)
            {
                m_Log.Warn(FormatLogMessage("SetClientAuthentication failed: [{0}]", lError));

                Stop();
                return lError;
            }

            // Keep-alive starts only after every setup step has succeeded.
            SessionKeepAlive(true);

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("TransportLayer connect established (TLS={0})", _useTLS));
            }

            // lError is 0 at this point, the success value.
            return lError;
        }

        /// <summary>
        /// Decides and performs TLS for the option given. TLS_Trusted requires TLS with certificate
        /// validation; TLS_Secured tries TLS without validation and falls back to the plain socket
        /// if the server refuses; any other option stays plain and returns true. The StartTLS PDU
        /// is sent first, and the transport is switched only after it succeeds. If the switch
        /// itself fails, the connection is stopped and false is returned. Example: TLS_Secured with
        /// a server that rejects StartTLS leaves _useTLS false and returns true.
        /// </summary>
        public bool CheckStartTLS(E_TLSSecurityOption clientSecurityOption)
        {
            var validateCert = (E_TLSSecurityOption.TLS_Trusted == clientSecurityOption);
            if (validateCert)
            {
                _useTLS = true;
            }
            else
                _useTLS = (E_TLSSecurityOption.TLS_Secured == clientSecurityOption);

            if (_useTLS)
            {
                //server may reject StartTLS request (if TLS socket encryption disabled here)
                // to support such cases the client may return back to plain socket level
                m_transport.PrepareStartTLS(true);
                long lError = StartTLS();
                if (0 != lError)
                {
                    m_transport.PrepareStartTLS(false);
                    // Only the trusted option treats a refusal as fatal. lError is set to -2 for
                    // the log, but the method reports the failure only by returning false.
                    if (validateCert)
                    {
                        lError = -2;
                        sLastErrorString = string.Format(
                            "TLS socket encryption failed on server [{0}]", (m_UCAddressInformation.GetInfoForLog()));

                        m_Log.Error(FormatLogMessage("TransportLayer connect failed: {0}", sLastErrorString));

                        Stop();
                        return false;
                    }

                    // Secured mode goes on over the plain socket.
                    _useTLS = false;
                }
                else
                {
                    // The server agreed, so the transport now performs the TLS handshake and
                    // validates the certificate only for TLS_Trusted.
                    lError = m_transport.StartTLS(validateCert);

                    if (0 != lError)
                    {
                        sLastErrorString = m_transport.GetLastErrorString();
                        eErrorSource = m_transport.GetErrorSource();

                        lError = -2;

                        m_Log.Warn(FormatLogMessage("StartTLS failed: {0} - (ValidateCert={1}) [{2}]", lError, validateCert, sLastErrorString));

                        Stop();
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// stops this instance of the SrvConnection
        /// </summary>
        /// <returns>Flag if command was successfull</returns>
        public bool Stop()
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Proxy Server stop"));
            }

            // Keep-alive stops first, so no tick sends a PDU through a protocol that is being
            // stopped.
            if (m_keepAliveTimer != null)
                KeepAliveTimerDispose();

            // Stays true when no transport exists; only the transport's Disconnect result can make
            // Stop return false.
            bool bStatus = true;

            if (m_asn1Framing != null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("Stop/Disconnect Asn1 Framing"));
                }
                // Framing is stopped and disconnected first, then the protocol, then the
                // transport.
                m_asn1Framing.StopProcessing();
                m_asn1Framing.Disconnect();
            }
            // Uses the protocol property, which is null if CreateASN1Framing never ran.
            if (protocol != null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("try complete all pending operations"));
                }
                protocol.StopProcessing();

                //make sure all pending calls will be completed
                protocol.RemoveAllEventHandlers();
            }
            if (m_transport != null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("Disconnect TransportLayer"));
                }
                m_transport.StopProcessing();
                // A Disconnect result of 0 counts as success.
                bStatus = 0 == m_transport.Disconnect();
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("Disconnect TransportLayer [{0}]", bStatus));
                }
            }

            return bStatus;
        }

        /// <summary>
        /// method to create the ASN1 Framing stack for this ucserver connection - is called from Connect
        /// </summary>
        /// <returns></returns>
        private ENetAsnFraming CreateASN1Framing()
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Create asn1 framing"));
            }

            // Each call creates a new framing and protocol pair and replaces any earlier pair.
            m_asn1Framing = new ENetAsnFraming();
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("create ENetROSE/Protocol interface"));
            }

            m_ROSEprotocol = new ENetROSEInterfaceROSEImpl();
            // The setting is in seconds and the protocol takes milliseconds; for example, 10
            // seconds becomes 10000.
            protocol.SetMaxInvokeWaitTime(Common.Asn1ROSEprotocolInvokeTimeoutSec * 1000);

            if (Common.Asn1ROSEoutLoggingActivated)
            {
                // Protocol logging is tagged with ObjId so its output can be matched with this
                // connection's log lines.
                protocol.ActivateROSEProtocol(true, ObjId);
            }

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("map interfaces"));
            }

            // Outgoing path: the protocol writes to the framing, and the framing writes to the
            // transport.
            m_asn1Framing.transportLayer = m_transport;
            protocol.transportLayer = m_asn1Framing;

            // Incoming path: the transport hands received data to the framing, and the framing
            // hands framed units to the protocol.
            m_transport.dataSink = m_asn1Framing;
            m_asn1Framing.dataSink = protocol;

            // Framing starts here, before ConnectTransportLayer starts the transport's processing,
            // so it is running when the first data arrives.
            m_asn1Framing.StartProcessing();

            return m_asn1Framing;
        }

        /// <summary>
        /// internal connect/bind call for transportlayer
        /// </summary>
        /// <returns>the status of the bind operation</returns>
        internal long ConnectTransportLayer()
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("ConnectTransportLayer"));
            }

            // Same resolution as in Connect, but with a fixed 5-second timeout; it mainly matters
            // when this internal method is called directly.
            if (!m_UCAddressInformation.bIsValid)
            {
                SocketError socket;
                if (!SrvLocator.GetUCAddressInformation(ref m_UCAddressInformation, out socket, 5, false))
                {
                    sLastErrorString = m_UCAddressInformation.sLastError;
                    eErrorSource = E_ERRORSOURCE.OTHER;
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage(sLastErrorString));
                    }
                    return (long)socket;
                }
            }

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Create new TransportLayer_TCP Instance"));
            }
            //create new instance of TransportLayer_TCP
            m_transport = new TransportLayer_TCP(m_UCAddressInformation);

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Register connectionState events"));
            }
            // Subscribed before the transport's Connect call, so any connect event from that call
            // reaches this instance.
            _TransportLayerConnectionState.ConnectEvent += ConnectionState_ConnectEvent;

            _TransportLayerConnectionState.DisconnectEvent += ConnectionState_Disconnect;


            //now bind to the network by calling the connect method
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Try connect TransportLayer"));
            }

            long lError = m_transport.Connect();

            if (0 != lError)
            {
                sLastErrorString = m_transport.GetLastErrorString();
                eErrorSource = m_transport.GetErrorSource();

                // Every transport error becomes -2; the original text and source stay in
                // sLastErrorString and eErrorSource.
                lError = -2;

                m_Log.Warn(FormatLogMessage("TransportLayer connection failed: {0} - [{1}]", lError, sLastErrorString));

                Stop();
                return lError;
            }

            //now create the asn1 framing stack
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Try CreateASN1Framing"));
            }
            // The stack is built only after the socket has connected and before the transport's
            // processing starts.
            CreateASN1Framing();

            //now start/activate the read thread
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("Try StartProcessing TransportLayer"));
            }
            // The transport's processing starts only once the data sinks are wired, so incoming
            // data has a place to go.
            m_transport.StartProcessing();

            return lError;
        }

        /// <summary>
        /// internal function used to negotiate the UMC version
        /// </summary>
        /// <param name="bServer2ServerCommunication">flag for server to server communication</param>
        /// <param name="bUseAnonymousLogin">flag if UCServer should perform an anonymous login</param>
        /// <param name="sAnonymousHintData">hint data for the anonymous login</param>
        /// <returns>negotiation status</returns>
        internal long NegotiateServerConnection(Boolean bServer2ServerCommunication, Boolean bUseAnonymousLogin, string sAnonymousHintData)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("call NegotiateServerConnection({0}) [Server2Server={1}] [Anonymous={2}/{3}]", ENETCTIVERSION.V500, bServer2ServerCommunication, bUseAnonymousLogin, sAnonymousHintData));
            }

            // clean up actual ucserver information - in case something goes wrong and we catch again one of
            // the errors (57: CannotConnectToUMServer) and have an older value left!
            UCServerVersion = string.Empty;
            UCServerProductVersion = string.Empty;
            UCServerConnectionId = string.Empty;

            // store server2server flag for the connection
            _bServer2ServerCommunication = bServer2ServerCommunication;

            // Stays null unless an argument check or the server reply fails.
            ErrorInfo error = null;

            // prevent weird usage for smart clients, which don´t know the difference
            if (bUseAnonymousLogin)
            {
                // An anonymous login needs non-blank hint data and cannot be combined with
                // server-to-server mode. Either case returns -1 before anything is sent, although
                // _bServer2ServerCommunication has already been updated by then.
                if (String.IsNullOrWhiteSpace(sAnonymousHintData))
                {
                    sLastErrorString = string.Format("AnonymousLogin requires HintData [HintData={0}]", sAnonymousHintData);
                    error = new ErrorInfo(-1, 22, sLastErrorString, E_ERRORSOURCE.WRAPPER);
                }
                else if (_bServer2ServerCommunication)
                {
                    sLastErrorString = string.Format("Invalid Anonymous Login with additional Server2Server communication [HintData={0}]", sAnonymousHintData);
                    error = new ErrorInfo(-1, 22, sLastErrorString, E_ERRORSOURCE.WRAPPER);
                }
            }

            if (null != error)
            {
                m_Log.Error(FormatLogMessage("NegotiateServerConnection ErrorInfo: [{0}]", error.GetError4Log()));
                // The anonymous flag and hint below are not stored when these checks fail, so the
                // previous values remain.
                return -1;
            }

            // store anonymous login data for the connection
            _bUseAnonymousLogin = bUseAnonymousLogin;
            _sAnonymousHintData = sAnonymousHintData;

            // create optional parameters
            var ucncOptParam = new OptionalParameters();
            // Every negotiation sends the assembly file version and ObjId, so the server receives
            // this instance's id.
            ucncOptParam.Add(new OptionalParam("UCNETConnectorFileVersion", Common.GetAssemblyFileVersion()));
            ucncOptParam.Add(new OptionalParam("UCNETConnectorConnectionId", ObjId));

            // Anonymous and server-to-server parameters exclude each other: an anonymous
            // negotiation sends AnonymousLogin=1 and the hint, and any other negotiation sends
            // Server2Server as 1 or 0.
            if (true == _bUseAnonymousLogin)
            {
                ucncOptParam.Add(new OptionalParam("AnonymousLogin", _bUseAnonymousLogin ? 1 : 0));
                ucncOptParam.Add(new OptionalParam("AnonymousHintData", _sAnonymousHintData));
            }
            else
            {
                ucncOptParam.Add(new OptionalParam("Server2Server", _bServer2ServerCommunication ? 1 : 0));
            }

            if (!string.IsNullOrWhiteSpace(_ClientDeviceID))
                ucncOptParam.Add(new OptionalParam("ClientDeviceId", _ClientDeviceID));

            if (!string.IsNullOrWhiteSpace(_ClientDeviceName))
                ucncOptParam.Add(new OptionalParam("ClientDeviceName", _ClientDeviceName));

            var arg = new AsnNegotiateServerConnectionArgument();           
            // The client protocol version offered is a fixed value; the server's own version is
            // stored later in _serverProtocolVersion.
            arg.iClientProtocolVersion = new Com.Garlabex.Asn1.Runtime.Asn1Integer(30);
            arg.optionalParams = ucncOptParam.GetAsnObject();

            var res = new AsnNegotiateServerConnectionResult();
            var err = new AsnNegotiateServerConnectionError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("asn1Call Invoke_asnNegotiateServerConnection ({0}) [Anonymous={1}/{2}]", ENETCTIVERSION.V500, _bUseAnonymousLogin, _sAnonymousHintData));
            }

            // res and err are read right after this call returns, so it returns with the server's
            // reply filled into res on success or into err on a server-reported error. The final
            // -1 is passed as it stands.
            var lError = (E_PROTOCOLERROR)protocol.Invoke_asnNegotiateServerConnection(arg, res, err, -1);

            switch (lError)
            {
                case E_PROTOCOLERROR.SUCCESS:
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("NegotiateServerConnection Result == {0}", lError));
                    }
                    break;

                case E_PROTOCOLERROR.ERROR_PEER_REPORTED:
                    // Returns the server's errorDetail value when one is present, otherwise the
                    // ERROR_PEER_REPORTED code itself. The error string is copied only when the
                    // server sent one.
                    var lErrorVal = (long) lError;
                    if (null != err.errorDetail)
                    {
                        lErrorVal = ((Com.Garlabex.Asn1.Runtime.Asn1Enumerated) err.errorDetail).mValue;
                    }
                    if (null != err.u8sErrorString)
                    {
                        sLastErrorString = ENetCLRLib.Common.Asn1ToString(err.u8sErrorString);
                    }

                    error = new ErrorInfo(
                        (long)lError, 
                        lErrorVal, 
                        sLastErrorString, 
                        E_ERRORSOURCE.PROTOCOL);

                    m_Log.Error(FormatLogMessage("NegotiateServerConnection Result == {0}: ErrorInfo: [{1}]",
                                                                lError, error.GetError4Log()));

                    return lErrorVal;

                default:
                    // Any other result is a ROSE-level failure and is returned as its numeric
                    // code, with its text kept in sLastErrorString.
                    var rError = (long) lError;
                    sLastErrorString = string.Format("ROSE protocol error; [{0}]", SnaccROSEBase.GetErrorString(rError));
                    error = new ErrorInfo(
                        (long) lError, 
                        rError, 
                        sLastErrorString, 
                        E_ERRORSOURCE.PROTOCOL);

                    m_Log.Error(FormatLogMessage("NegotiateServerConnection Result == {0}: ErrorInfo: [{1}]",
                                                                lError, error.GetError4Log()));

                    return rError;
            }

            // All optional result parameters are read before the anonymous check below, so the
            // server version, connection id and busy timeout are known even if that check fails.
            if (res.optionalParams != null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("NegotiateServerConnection has optional parameters ..."));
                }

                OptionalParameters optionalParameters = new OptionalParameters(res.optionalParams);

                foreach (var param in optionalParameters)
                {
                    // Keys are normalised with ToUpperTrimmedString and compared with the
                    // upper-case names in the switch below.
                    String shortKey = StringManipulation.ToUpperTrimmedString(param.skey, false);

                    // Binary values become the literal text "binaryData", integer and string
                    // values become their ToString text, and any other choice or a null value
                    // stays empty.
                    String shortValue = string.Empty;
                    var v = param.value;
                    if (v != null)
                    {
                        switch (v.ChoiceID)
                        {
                            case E_OPTIONALPARAMVALUE_TYPE.BINARYDATA:
                                shortValue = "binaryData";
                                break;

                            case E_OPTIONALPARAMVALUE_TYPE.INTEGERDATA:
                            case E_OPTIONALPARAMVALUE_TYPE.STRINGDATA:
                                shortValue = v.GetElement().ToString();
                                break;
                        }
                    }

                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("NegotiateServerConnection optional parameter [{0}={1}]",
                                                       param.skey, shortValue));
                    }

                    switch (shortKey)
                    {
                        case "SERVERBUSYTIMEOUT":
                            if (string.IsNullOrWhiteSpace(shortValue))
                                break;

                            // Non-blank text is parsed as a decimal int, so "5000" gives 5000;
                            // text that is not a number makes Convert.ToInt32 throw.
                            iServerBusyTimeout = Convert.ToInt32(shortValue);
                            break;

                        case "SERVERVERSION":
                            UCServerVersion = shortValue;
                            break;

                        case "PRODUCTVERSION":
                            UCServerProductVersion = shortValue;
                            break;

                        case "SERVERCONNECTIONID":
                            UCServerConnectionId = shortValue;
                            break;

                        case "PRESENCEDOMAINS":
                            // Replaces the presence-domain list. An empty value still clears it
                            // and adds one entry built from the empty string.
                            SetPresenceDomainsForServer(shortValue);
                            break;

                        case "ANONYMOUSUSERNAME":
                            // Ignored unless this negotiation requested anonymous login.
                            if (!_bUseAnonymousLogin)
                                break;

                            AnonymousUsername = shortValue;
                            break;

                        default:
                            m_Log.Trace(FormatLogMessage("optional parameter from NegotiateServerConnection not in use [{0}]", 
                                                                         param.skey));
                            break;
                    }
            }
            }

            // check server capabilities vs. connection settings
            if (_bUseAnonymousLogin && String.IsNullOrWhiteSpace(AnonymousUsername))
            {
                // A server that accepts an anonymous negotiation but sends no ANONYMOUSUSERNAME is
                // treated as not supporting it. The enum value is returned as the result, and the
                // server authentication data below is not stored.
                sLastErrorString = string.Format("AnonymousLogin not supported by this UCServer [HintData={0}]", sAnonymousHintData);
                error = new ErrorInfo((long)E_PROTOCOLERROR.ERROR_PEER_REPORTED, (int)E_LOGONERROR.ANONYMOUSLOGINNOTSUPPORTED, sLastErrorString, E_ERRORSOURCE.PROTOCOL);

                m_Log.Error(FormatLogMessage("NegotiateServerConnection Result == {0}: ErrorInfo: [{1}]",
                                                            lError, error.GetError4Log()));
                return (long)E_LOGONERROR.ANONYMOUSLOGINNOTSUPPORTED;
            }

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("NegotiateServerConnection set server parameters ..."));
            }

            var encoder = new ASCIIEncoding();
            // Decoded as ASCII; later encrypted authentication uses this string as its key input.
            _serverAuthentication = encoder.GetString(res.sServerAuthentication.mValue);
            // These three values are copied only on success, so a failed negotiation leaves the
            // values from any earlier one.
            _serverProtocolVersion = res.iServerProtocolVersion.mValue;
            _serverUMSecurityOption = res.iServerUMSecurityOption.mValue;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("NegotiateServerConnection: [{0}={1}]", "_serverProtocolVersion", _serverProtocolVersion));
                m_Log.Debug(FormatLogMessage("NegotiateServerConnection: [{0}={1}]", "_serverUMSecurityOption", _serverUMSecurityOption));
                // Only a hash of the authentication string is logged, not the string itself.
                m_Log.Debug(FormatLogMessage("NegotiateServerConnection: [{0}={1}]", "_serverAuthentication", StringManipulation.ToSHA1Hash(_serverAuthentication)));

                if (!string.IsNullOrWhiteSpace(UCServerConnectionId))
                    m_Log.Debug(FormatLogMessage("NegotiateServerConnection: [{0}={1}]", "ServerConnectionId", UCServerConnectionId));

                if (_bUseAnonymousLogin)
                    m_Log.Debug(FormatLogMessage("NegotiateServerConnection: [{0}={1}]", "AnonymousUsername", AnonymousUsername));

                m_Log.Debug(FormatLogMessage("NegotiateServerConnection final result value: {0}", lError));
            }

            // Returns the SUCCESS code, which Connect compares with 0.
            return (long)lError;
        }

        /// <summary>
        /// internal function used to set the client authentication
        /// after a successful negotiation
        /// </summary>
        /// <param name="clientAppId">the client application id</param>
        /// <returns>set_client_authentication status</returns>
        internal long SetClientAuthentication(E_CLIENTAPPID clientAppId)
        {
            // Overwrites the stored app id so the value sent and _ClientAppId match.
            _ClientAppId = clientAppId;

            var encoder = new ASCIIEncoding();

            // The authentication proof is the server authentication string from negotiation,
            // encrypted with a fixed client key and sent as ASCII bytes. Without a prior
            // negotiation, _serverAuthentication is still null at this point.
            var arg = new AsnSetClientAuthenticationArgument((int)_ClientAppId, encoder.GetBytes(Common.EncryptString(_serverAuthentication, "<client-authentication-key>")));

            // create optional parameters
            var ucncOptParam = new OptionalParameters();
            // Same identification parameters as in negotiation, so both PDUs carry the same ids.
            ucncOptParam.Add(new OptionalParam("UCNETConnectorFileVersion", Common.GetAssemblyFileVersion()));
            ucncOptParam.Add(new OptionalParam("UCNETConnectorConnectionId", ObjId));

            if (!string.IsNullOrWhiteSpace(_ClientDeviceID))
                ucncOptParam.Add(new OptionalParam("ClientDeviceId", _ClientDeviceID.ToString()));

            if (!string.IsNullOrWhiteSpace(_ClientDeviceName))
                ucncOptParam.Add(new OptionalParam("ClientDeviceName", _ClientDeviceName));

            arg.optionalParams = ucncOptParam.GetAsnObject();

            var res = new AsnSetClientAuthenticationResult();
            var err = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("asn1Call Invoke_asnSetClientAuthentication [{0}]", _ClientAppId));
            }

            var lError = (E_PROTOCOLERROR)protocol.Invoke_asnSetClientAuthentication(arg, res, err, -1);

            ErrorInfo error = null;

            switch (lError)
            {
                case E_PROTOCOLERROR.SUCCESS:
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("SetClientAuthentication [Result={0}]", lError));
                    }
                    break;

                case E_PROTOCOLERROR.ERROR_PEER_REPORTED:
                    // A server-reported error returns the ERROR_PEER_REPORTED code itself, unlike
                    // negotiation, which returns the server's detail value; here the detail only
                    // reaches the log through ErrorInfo.
                    error = new ErrorInfo(lError, err);
                    m_Log.Error(FormatLogMessage("SetClientAuthentication [Result={0}]: ErrorInfo: [{1}]",
                                 lError, error.GetError4Log()));

                    return (long)lError;

                default:
                    var lErrorRose = (long)lError;
                    sLastErrorString = string.Format("ROSE protocol error; [{0}]", SnaccROSEBase.GetErrorString(lErrorRose));
                    error = new ErrorInfo((long)lError, lErrorRose, sLastErrorString, E_ERRORSOURCE.PROTOCOL);

                    m_Log.Error(FormatLogMessage("SetClientAuthentication Result == {0}: ErrorInfo: [{1}]",
                                                                lError, error.GetError4Log()));

                    return lErrorRose;
            }

            return (long)lError;
        }

        /// <summary>
        /// handle the session keep alive using an timer
        /// </summary>
        /// <param name="bActivateTimer">activate/deactivate the keep alive timer</param>
        /// <returns>the status of the operation</returns>
        internal bool SessionKeepAlive(bool bActivateTimer)
        {
            //lock
            lock (_syncroot)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("Creating KeepAlive TimerCallBack [Activate={0}]", bActivateTimer));
                }

                if (bActivateTimer)
                {
                    // A second activation while a timer exists does nothing, so at most one timer
                    // runs.
                    if ((null == m_keepAliveTimer))
                    {
                        var tc = new TimerCallback(KeepAliveTimerCallBack);
                        // This instance is passed as timer state; the callback ignores it and uses
                        // its own fields.
                        m_keepAliveTimer = new Timer(tc, this, iTimeOutCheckStartIntervall, iTimeOutCheckIntervall);
                    }
                }
                else
                {
                    if (null != m_keepAliveTimer)
                    {
                        // Ticks are halted before disposal. A tick that is already running
                        // finishes first, because it holds the same lock this block waits for.
                        m_keepAliveTimer.Change(Timeout.Infinite, Timeout.Infinite);
                        m_keepAliveTimer.Dispose();
                        m_keepAliveTimer = null;
                    }
                }
            }
            // Always returns true; the result carries no status.
            return true;
        }

        /// <summary>
        /// the function which is called from the timer
        /// </summary>
        /// <param name="stateInfo">param forwarded from the timer - here not used</param>
        private void KeepAliveTimerCallBack(Object stateInfo)
        {
            //lock
            lock (_syncroot)
            {
                // Without a transport there is nothing to send, so the tick is skipped and the
                // timer keeps running.
                if (null == m_transport)
                {
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("KeepAlive FAILED - TransportLayer not initialized"));
                    }
                    return;
                }

                if (m_Log.IsTraceEnabled)
                {
                    m_Log.Trace(FormatLogMessage("KeepAlive TimerCallBack for [{0}]", m_UCAddressInformation.GetInfoForLog()));
                }

                var keepAlivePDU = new AsnKeepAliveArgument();
                // The keep-alive PDU carries no data, only an ASN.1 NULL field.
                keepAlivePDU.dummy = new Com.Garlabex.Asn1.Runtime.Asn1Null();

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("asn1Call Event_asnKeepAlive"));
                }

                // Sent with no result or error object. A failure is only logged and written to
                // sLastErrorString; the timer keeps ticking.
                var lError = (E_PROTOCOLERROR)protocol.Event_asnKeepAlive(keepAlivePDU);

                ErrorInfo error = null;

                switch (lError)
                {
                    case E_PROTOCOLERROR.SUCCESS:
                        break;

                    default:
                        var lErrorRose = (long)lError;
                        sLastErrorString = string.Format("ROSE protocol error; [{0}]", SnaccROSEBase.GetErrorString(lErrorRose));
                        error = new ErrorInfo((long)lError, lErrorRose, sLastErrorString, E_ERRORSOURCE.PROTOCOL);

                        m_Log.Error(FormatLogMessage("Event_asnKeepAlive Result == {0}: ErrorInfo: [{1}]",
                                                                    lError, error.GetError4Log()));
                        break;
                }
            }
        }

        /// <summary>
        /// handle the session keep alive auto off via timer
        /// </summary>
        private void KeepAliveTimerDispose()
        {
            //lock
            lock (_syncroot)
            {
                // Same teardown as SessionKeepAlive(false); Stop, failed logons and Logoff use it.
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(FormatLogMessage("Disposing KeepAlive TimerCallBack"));
                }

                if (null != m_keepAliveTimer)
                {
                    m_keepAliveTimer.Change(Timeout.Infinite, Timeout.Infinite);
                    m_keepAliveTimer.Dispose();
                    m_keepAliveTimer = null;
                }
            }
        }

        /// <summary>
        /// internal function used to set the connection to a secure mode
        /// </summary>
        /// <returns>open or set status</returns>
        internal long StartTLS()
        {
            // Sends the StartTLS request only; CheckStartTLS switches the socket to TLS after this
            // succeeds.
            var arg = new AsnStartTLSArgument();
            var res = new AsnStartTLSResult();
            var err = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("asn1Call Invoke_asnStartTLS"));
            }

            var lError = (E_PROTOCOLERROR)protocol.Invoke_asnStartTLS(arg, res, err, -1);

            ErrorInfo error = null;

            switch (lError)
            {
                case E_PROTOCOLERROR.SUCCESS:
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("StartTLS [Result={0}]", lError));
                    }
                    break;

                case E_PROTOCOLERROR.ERROR_PEER_REPORTED:
                    // A server that refuses for lack of resources is logged as a warning rather
                    // than an error; the return value is the same ERROR_PEER_REPORTED code in both
                    // cases.
                    error = new ErrorInfo(lError, err);

                    bool bBusyInfo = false;
                    switch (error.lError)
                    {
                        case (long)E_LOGONERROR.ANONYMOUSREFUSEDNORESOURCES:
                            {
                                bBusyInfo = true;
                            }
                            break;
                    }

                    if (bBusyInfo)
                        m_Log.Warn(FormatLogMessage("StartTLS [Result={0}]: ErrorInfo: [{1}]",
                                        lError, error.GetError4Log()));
                    else
                        m_Log.Error(FormatLogMessage("StartTLS [Result={0}]: ErrorInfo: [{1}]",
                                     lError, error.GetError4Log()));

                    return (long)lError;

                default:
                    var lErrorRose = (long)lError;
                    sLastErrorString = string.Format("ROSE protocol error; [{0}]", SnaccROSEBase.GetErrorString(lErrorRose));
                    error = new ErrorInfo(
                                (long)lError, 
                                lErrorRose, 
                                sLastErrorString, 
                                E_ERRORSOURCE.PROTOCOL );

                    m_Log.Error(FormatLogMessage("StartTLS Result == {0}: ErrorInfo: [{1}]",
                                                               lError, error.GetError4Log()));

                    return lErrorRose;
            }

            return (long)lError;
        }

        /// <summary>
        /// internal function used to execute the logon
        /// </summary>
        /// <param name="client">client information</param>
        /// <param name="myContact">Contact with own information after successful logon</param>
        /// <param name="error4User">detailed error information coming from server</param>
        /// <returns>logon status</returns>
        internal long Logon(Client client, out Contact myContact, out ErrorInfo error4User)
        {
            // Both outputs are set first, so every return path, including the early ones, leaves
            // them defined.
            myContact = null;
            error4User = null;

            var authentication = new AsnAuthenticationChoice();

            // The authentication type decides how credentials are packed. SIMPLE sends the
            // password as given; SIMPLE_CRYPT and WINUSER encrypt with the server authentication
            // string from negotiation; ENHANCED and unknown types throw NotImplementedException
            // before anything is sent.
            switch (client.AuthType)
            {
                case E_AUTHENTIFICATION_TYPE.SIMPLE:
                    var authenticationsimple = new AsnAuthenticationSimple(client.sUserName, client.sPassword);
                    authentication.Set_simple(authenticationsimple);
                    break;

                case E_AUTHENTIFICATION_TYPE.SIMPLE_CRYPT:
                    var authenticationsimplecrypt = new AsnAuthenticationSimpleCrypt(client.sUserName, Common.EncryptString(client.sPassword, _serverAuthentication));
                    authentication.Set_simplecrypt(authenticationsimplecrypt);
                    break;

                case E_AUTHENTIFICATION_TYPE.WINUSER:
                    // Uses the identity of the running process, so no password is sent; the user
                    // name encrypted with the server string serves as the proof.
                    var identity = WindowsIdentity.GetCurrent();

                    if (identity != null)
                    {
                        //Formaterwartung: DOMAIN\user
                        var sUserName = identity.Name;
                        var splittetUserName = sUserName.Split('\\');
                        sUserName = splittetUserName[1];

                        var authentificationWinUser = new AsnAuthenticationWinuser(sUserName, Common.EncryptString(sUserName, _serverAuthentication));
                        authentication.Set_winuser(authentificationWinUser);
                    }
                    else
                    {
                        m_Log.Error(FormatLogMessage("Can´t read windows credentials!"));
                        // Returns -1 with detail -1001 without sending a logon PDU.
                        error4User = new ErrorInfo(-1, -1001, "Can´t read windows credentials!", E_ERRORSOURCE.PROTOCOL);
                        return -1;
                    }
                    break;

                case E_AUTHENTIFICATION_TYPE.ENHANCED:
                    m_Log.Error(FormatLogMessage("The enhanced authentification on the Server is not yet supported by the UCConnector!"));
                    throw new NotImplementedException("The enhanced authentification on the Server is not yet supported by the UCConnector!");

                default:
                    var errorMessage = string.Format("AuthentificationType [{0}] not yet supported by UCConnector!", client.AuthType);
                    m_Log.Error(FormatLogMessage(errorMessage));
                    throw new NotImplementedException(errorMessage);
            }

            //Attention!!! the name computer is expected by the phoneapp.UmClient on incoming calls
            var computer = Environment.GetEnvironmentVariable("COMPUTERNAME");
            var sClientVersion = Common.GetAssemblyFileVersion();
            // The client version is this assembly's file version; the two literal 1 arguments are
            // passed as they stand.
            var arg = new AsnLogonArgument(1, sClientVersion, 1, computer, authentication);
            var res = new AsnLogonResult();
            var err = new AsnLogonError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("asn1Call Invoke_asnLogon {0} - [Computer={1}] [ClientVersion={2}] [ClientName={3}]",
                                                            client.ToLogString(), computer, sClientVersion, client.sUserName));
            }

            var lError = (E_PROTOCOLERROR)protocol.Invoke_asnLogon(arg, res, err, -1);

            ErrorInfo error = null;

            switch (lError)
            {
                case E_PROTOCOLERROR.SUCCESS:
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("Logon Result == {0}",lError));
                    }
                    // The caller's own contact is built from the logon result.
                    myContact = new Contact(res.ownContact);
                    break;

                case E_PROTOCOLERROR.ERROR_PEER_REPORTED:
                    var lErrorVal = (long)lError;
                    // When errorDetail is present, its enum value becomes the detail code and the
                    // server's text, or an empty string, replaces sLastErrorString. Without it,
                    // the detail stays the protocol code and sLastErrorString keeps its earlier
                    // text.
                    if (null != err.errorDetail)
                    {
                        lErrorVal = ((Com.Garlabex.Asn1.Runtime.Asn1Enumerated) err.errorDetail).mValue;
                        sLastErrorString = null != err.u8sErrorString ? ENetCLRLib.Common.Asn1ToString(err.u8sErrorString) : "";
                        if (!string.IsNullOrEmpty(sLastErrorString))
                        {
                            if (m_Log.IsDebugEnabled)
                            {
                                m_Log.Debug(sLastErrorString);// print to logile if present
                            }
                        }
                        else
                            sLastErrorString = "";
                    }

                    eErrorSource = E_ERRORSOURCE.PROTOCOL;
                    error4User = new ErrorInfo((long)lError, lErrorVal, sLastErrorString, E_PROTOCOL_ERROR_TYP.ERRORSTATUS);

                    m_Log.Error(FormatLogMessage("Logon [Result={0}]: ErrorInfo: [{1}] [ClientName={2}]",
                        lError, error4User.GetError4Log(), client.sUserName));

                    // A failed logon stops the keep-alive timer but leaves the connection open;
                    // the caller decides whether to call Stop.
                    KeepAliveTimerDispose();
                    return (long)lError;

                default:
                    var lErrorRose = (long)lError;
                    sLastErrorString = string.Format("ROSE protocol error; [{0}]", SnaccROSEBase.GetErrorString(lErrorRose));
                    error4User = new ErrorInfo((long)lError, lErrorRose, sLastErrorString, E_ERRORSOURCE.PROTOCOL);

                    m_Log.Error(FormatLogMessage("Logon [Result={0}]: ErrorInfo: [{1}] [ClientName={2}]",
                        lError, error4User.GetError4Log(), client.sUserName));

                    KeepAliveTimerDispose();
                    return lErrorRose;
            }

            return (long)lError;
        }

        /// <summary>
        /// internal function used to execute the logoff
        /// </summary>
        /// <param name="client">client information or null for force logoff</param>
        /// <param name="error4User">detailed error information coming from server</param>
        /// <returns>logoff status</returns>
        internal bool Logoff(Client client, out ErrorInfo error4User)
        {
            error4User = null;

            var userMonitoringName = String.Empty;
            // A null client is allowed and only changes the log text.
            if (null != client)
            {
                userMonitoringName = client.ToLogString();
            }

            // Keep-alive stops before the logoff PDU, so no keep-alive follows it, and it stays
            // stopped even if sending fails.
            KeepAliveTimerDispose();

            var arg = new AsnLogoffArgument();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug(FormatLogMessage("asn1Call Event_asnLogoff {0}", userMonitoringName));
            }

            // Logoff is sent with no result or error object, so only the call's own return code is
            // checked.
            var lError = (long)protocol.Event_asnLogoff(arg);

            switch (lError)
            {
                case (long)E_PROTOCOLERROR.SUCCESS:
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug(FormatLogMessage("Logoff Result == {0}",lError));
                    }
                    break;
                default:
                    var lErrorRose = (long)lError;
                    sLastErrorString = string.Format("ROSE protocol error; [{0}]", SnaccROSEBase.GetErrorString(lErrorRose));
                    var error = new ErrorInfo((long)lError, lErrorRose, sLastErrorString, E_ERRORSOURCE.PROTOCOL);

                    m_Log.Error(FormatLogMessage("Logoff Result == {0}: ErrorInfo: [{1}]",
                                                                lError, error.GetError4Log()));

                    // Failure is reported only as false; the text is left in sLastErrorString.
                    return false;
            }

            return true;
        }

        /// <summary>
        /// internal method to get the connection id of this connection
        /// </summary>
        /// <returns></returns>
        public string GetConnectionId()
        {
            string sConnectionId = string.Empty;
            
            // Puts the server's id in front when negotiation supplied one: server id "17" and
            // ObjId "9f3c" give "17.9f3c". Otherwise ObjId is used alone.
            if ( ! string.IsNullOrWhiteSpace(UCServerConnectionId)) {
                sConnectionId = string.Format("{0}.{1}", UCServerConnectionId, ObjId);
            } else {
                sConnectionId = ObjId;
            }

            return sConnectionId;
        }

        /// <summary>
        /// Format the log output to the following cons. pattern: [Connection ID] [Logging Text] [Ports] [Server IP:Port])
        /// </summary>
        /// <param name="format">The string format for the logging text</param>
        /// <param name="args">The strings to contact into the logging text</param>
        /// <returns>The formated string.</returns>
        private string FormatLogMessage(string format, params object[] args)
        {
            // Layout is connection id, message text, ports when a transport exists, then server
            // address, for example "[SrvConnId=17.9f3c] Proxy Server stop [Ports=50123->4711]
            // [UCSrv=...]".
            string info1 = string.Format("[SrvConnId={0}]", GetConnectionId());

            // Empty when no transport exists, so messages logged before a connect carry no ports.
            string info2 = string.Empty;
            if (null != m_transport)
                info2 = string.Format("[Ports={0}->{1}] ", m_transport.LocalPort, m_transport.RemotePort);

            string info3 = string.Format("[UCSrv={0}]", m_UCAddressInformation.ToString());

            // args is null only when a caller passes null explicitly. With no extra arguments,
            // params supplies an empty array, and the format text still goes through
            // string.Format.
            var info4 = args != null ? string.Format(format, args) : format;

            return string.Format(
                "{0} {1} {2}{3}",
                info1, info4, info2, info3);
        }
    }
}
