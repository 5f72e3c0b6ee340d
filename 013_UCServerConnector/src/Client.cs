/*
 * Manages one user's session with a UCServer through a single SrvConnection, which is created on
 * the first transport connect and kept for reuse. Connect runs the handshake in a fixed order
 * (transport, negotiation, TLS check, client authentication, keep-alive); Login then logs on and
 * builds the feature controllers. The connection status moves from INIT to ONEWAY to ONLINE, and
 * through DISCONNECT back to INIT; most of these transitions happen while _syncrootClient is held.
 * User objects are registered in lookup maps and expire on a timer: CheckObjectDestroy moves
 * expired users to a pending map, and DisposeUnusedUsers disposes them. The client itself may be
 * discarded once no users remain and its own expiry time has passed.
 */
using ENetCLRLib;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.Controller;
using UCServerConnector.Eventing;

namespace UCServerConnector
{
    /// <summary>
    /// Every call of the user leeds to a call of the UCServer Client
    /// </summary>
    internal class Client : IDisposable
    {
        #region public Events
        /// <summary>
        /// Raised from OnConnectionEstablish after a successful transport connect, and again when
        /// the full Connect chain succeeds. Handlers run while _syncrootClient is held.
        /// </summary>
        public event EventHandler ConnectionEstablish;
        /// <summary>
        /// Raised only from connectionState_Disconnect, and only when the link drops while the
        /// status is ONLINE or ONEWAY. Handlers run while _syncrootClient is held.
        /// </summary>
        public event EventHandler ConnectionLost;
        #endregion

        #region public fields

        /// <summary>
        /// Created lazily with double-checked locking on _syncrootClient. CreateControllers also
        /// assigns the backing field on login, which replaces any instance created here.
        /// </summary>
        internal ClientContentXMLController _ClientContentXMLController
        {
            get
            {
                if (m_ClientContentXMLController == null)
                {
                    lock (_syncrootClient)
                    {
                        if (m_ClientContentXMLController == null)
                            m_ClientContentXMLController = new ClientContentXMLController(this);
                    }
                }

                return m_ClientContentXMLController;
            }
        }
        /// <summary>
        /// Created lazily in the same double-checked way, and likewise replaced by
        /// CreateControllers on login.
        /// </summary>
        internal ClientContentController _ClientContentController
        {
            get
            {
                if (m_ClientContentController == null)
                {
                    lock (_syncrootClient)
                    {
                        if (m_ClientContentController == null)
                            m_ClientContentController = new ClientContentController(this);
                    }
                }

                return m_ClientContentController;
            }
        }

        internal Guid ID
        {
            get { return _sID; }
        }
        internal string sHostname
        {
            get { return _sHostname; }
        }
        internal int iPortnumber
        {
            get { return _iPortnumber; }
        }
        internal string sUserName
        {
            get { return _sUsername; }
            private set { _sUsername = value; }
        }
        internal string sPassword
        {
            get { return _sPassword; }
            private set { _sPassword = value; }
        }
        /// <summary>
        /// Reads and writes go straight to the protocol object of _Connection, so they need the
        /// connection that SrvConnectTransportLayer creates.
        /// </summary>
        internal int _iMaxInvokeWait
        {
            get { return _Connection.protocol.iMaxInvokeTimeoutMilliSec; }
            set
            {
                _Connection.protocol.SetMaxInvokeWaitTime(value);
            }
        }
        /// <summary>
        /// The getter reads the volatile field without taking a lock. The setter only logs when the
        /// new value equals the current one, so repeated assignments of the same status do no harm.
        /// </summary>
        internal E_STATUSTYP eConnectionStatus
        {
            get
            {
                return m_eClientConnectionStatus;
            }
            private set
            {
                if (m_eClientConnectionStatus == value)
                {
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("Update eConnectionStatus({0}): Old: {1} - New: {2} - same value will not be changed", ToLogString(), m_eClientConnectionStatus, value);

                    return;
                }

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("Update eConnectionStatus({0}): Old: {1} - New: {2}", ToLogString(), m_eClientConnectionStatus, value);
                m_eClientConnectionStatus = value;
            }
        }
        internal E_AUTHENTIFICATION_TYPE AuthType { get { return _authType; } private set { _authType = value; } }
        internal E_TLSSecurityOption TlsSecurityOption { get { return _TlsSecurityOption; } private set { _TlsSecurityOption = value; } }
        internal bool IsAnonymousClient { get { return _bIsAnonymousClient; } private set { _bIsAnonymousClient = value; } }
        internal string sAnonymousHintData { get { return _sAnonymousHintData; } private set { _sAnonymousHintData = value; } }

        /// <summary>
        /// This getter and the next three return an empty string or 0 until
        /// SrvConnectTransportLayer has created _Connection.
        /// </summary>
        internal string ServerVersion { get { return _Connection != null ? _Connection.UCServerVersion : string.Empty; } }
        internal string ServerProductVersion { get { return _Connection != null ? _Connection.UCServerProductVersion : string.Empty; } }
        internal string ServerConnectionId { get { return _Connection != null ? _Connection.GetConnectionId() : string.Empty; } }
        internal DateTime ServerConnectionEstablishedTimestamp
        {
            get { return m_dtServerConnectionEstablishedTimestamp; }
            private set { m_dtServerConnectionEstablishedTimestamp = value; }
        }
        internal long ServerProtocolVersion { get { return _Connection != null ? _Connection.ServerProtocolVersion : 0; } }

        internal E_CLIENTAPPID ClientAppId { get { return m_oClientAppId; } private set { m_oClientAppId = value; } }

        internal string _sContactId { get { return m_sContactId; } private set { m_sContactId = value; } }

        /// <summary>
        /// Absolute UTC expiry time of the client, starting 30 seconds after construction.
        /// UpdateClientLifeTime moves it, and CheckObjectDestroy compares it with the current time.
        /// </summary>
        internal DateTime m_dtObjectDestroy = DateTime.UtcNow.AddSeconds(30);

        #endregion

        #region Constructor
        /// <summary>
        /// Host name and user name are lowercased and trimmed before storing, so later
        /// case-insensitive comparisons and the hash key see normalized values. The password is
        /// kept exactly as given.
        /// </summary>
        internal Client(string sUsername, string sPassword, string anonymousHintData, string sHostname, int iPortnumber, E_AUTHENTIFICATION_TYPE authType, E_TLSSecurityOption tlsSecurityOption, Guid deviceId, string deviceName)
        {
            _sID = Guid.NewGuid();
            _userDeviceID = deviceId;
            _userDeviceName = deviceName;
            _sHostname = StringManipulation.ToLowerTrimmedString(sHostname, false);
            _iPortnumber = iPortnumber;
            _sUsername = StringManipulation.ToLowerTrimmedString(sUsername, false);
            _sPassword = sPassword;
            _sAnonymousHintData = anonymousHintData;
            _TlsSecurityOption = tlsSecurityOption;
            _authType = authType;

            // The cached key is still null at this point, so GetClientHashKey computes it from the
            // normalized values. Because it stays cached, a user name later replaced by anonymous
            // negotiation never changes the key.
            m_sClientHashKey = GetClientHashKey();
            string sClientLogId = string.Format("(ClientId={0}/{1}:{2}) ", ID, m_sClientHashKey, sUserName);
            // The event store receives the same prefix that ToLogString starts with, so its log
            // lines can be matched to this client.
            _ClientEventStore = new ClientEventStorage(sClientLogId);

            // Sets the expiry 30 seconds ahead. The keep-alive that UpdateClientLifeTime triggers
            // does nothing yet, because _Connection is still null.
            UpdateClientLifeTime(30);
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("create Client [{0}] for User ({1})", ToLogString(), sUsername);
        }
        #endregion

        #region Destroy/Dispose Client
        /// <summary>
        /// Releases expired sessions and users first, then lets the contact status controller check
        /// its own objects. It then disposes the event store and the controllers, disposes and
        /// forgets every active user, and finally closes the server link.
        /// </summary>
        public void Dispose()
        {
            DisposeClientObjects();
            if (_ContactStatusController != null)
                _ContactStatusController.CheckObjectDestroy();
            _ClientEventStore.Dispose();
            CleanupControllers();

            // Locks on the dictionary's ICollection.SyncRoot, the same object that
            // CheckObjectDestroy and RegisterUser lock on for this map.
            lock (((ICollection)m_ActiveUsersById).SyncRoot)
            {
                foreach (KeyValuePair<Guid, User> pair in m_ActiveUsersById)
                {
                    pair.Value.Dispose();
                }
                m_ActiveUsersById.Clear();
            }

            lock (((ICollection)m_ActiveUsersByObjRef).SyncRoot)
            {
                m_ActiveUsersByObjRef.Clear();
            }

            // LogoffAndDisconnect logs off only when the status is ONLINE. The Disconnect that
            // follows makes sure Stop is attempted and the status ends at INIT whatever state the
            // client was in.
            LogoffAndDisconnect();
            Disconnect();
        }

        /// <summary>
        /// Returns true when the owner may discard this client. A client in INIT returns true at
        /// once. If the event store is not ready, the result is false. Otherwise expired users are
        /// moved to m_Users2Destroy, and the result is true only when no users remain and the
        /// expiry has passed. Example: with three users, one of which is expired, that one is
        /// removed, iRemain is 2, the expiry moves 2 seconds ahead and false is returned.
        /// </summary>
        internal bool CheckObjectDestroy()
        {
            E_STATUSTYP currentConnectionStatus = eConnectionStatus;
            // Client is not connected.
            if (currentConnectionStatus == E_STATUSTYP.STATUS_INIT)
                return true;

            if (!_ClientEventStore.CheckObjectDestroy())
                return false;

            bool bDestroyed = false;
            int iRemain = 0;
            lock (((ICollection)m_ActiveUsersById).SyncRoot)
            {
                // Expired ids are collected first and removed after the loop, because a Dictionary
                // cannot be changed while it is being enumerated.
                List<Guid> dead = new List<Guid>();
                foreach (KeyValuePair<Guid, User> pair in m_ActiveUsersById)
                {
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("CheckObjectDestroy/User [{0}]", pair.Key);
                    if (pair.Value.CheckObjectDestroy())
                    {
                        dead.Add(pair.Key);
                        // Nested lock order is m_ActiveUsersById, then m_Users2Destroy. Any new
                        // code that takes both locks must keep this order.
                        lock (((ICollection)m_Users2Destroy).SyncRoot)
                        {
                            // The guard keeps Add from throwing when the same id is still pending
                            // from an earlier pass that has not been disposed yet.
                            if (!m_Users2Destroy.ContainsKey(pair.Key))
                                m_Users2Destroy.Add(pair.Key, pair.Value);
                        }
                        if (m_Log.IsDebugEnabled)
                            m_Log.Debug("User added to disposing list {0}", pair.Value.ToLogString());
                    }
                }

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("CheckObjectDestroy/User finished for {0} users", m_ActiveUsersById.Count);
                foreach (Guid deadUser in dead)
                {
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("Remove/User [{0}]", deadUser.ToString());

                    m_ActiveUsersById.Remove(deadUser);
                    bDestroyed = true;
                }

                iRemain = m_ActiveUsersById.Count;
            }

            // The number of remaining users becomes the new lifetime in seconds. With 0 remaining,
            // the expiry becomes the current time and no keep-alive is sent, so the expiry check
            // below passes on this call or the next one.
            if (bDestroyed)
                UpdateClientLifeTime(iRemain);

            if (iRemain != 0)
                return false;

            // Even with no users left, the client is kept until its own expiry time, for example
            // the 30 seconds set by RegisterUser.
            if (m_dtObjectDestroy >= DateTime.UtcNow)
                return false;

            return true;
        }

        /// <summary>
        /// Takes a snapshot of the pending users and clears the map under the lock. The users are
        /// disposed after the lock is released, so User.Dispose never runs while the dictionary
        /// lock is held.
        /// </summary>
        internal void DisposeUnusedUsers()
        {
            List<User> dead = new List<User>();
            lock (((ICollection)m_Users2Destroy).SyncRoot)
            {
                foreach (KeyValuePair<Guid, User> pair in m_Users2Destroy)
                {
                    dead.Add(pair.Value);
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("User will be disposed {0}", pair.Value.ToLogString());
                }

                m_Users2Destroy.Clear();
            }

            foreach (User deadUser in dead)
            {
                deadUser.Dispose();
            }
        }

        /// <summary>
        /// Cleanup unused users and session events
        /// </summary>
        internal void DisposeClientObjects()
        {
            // Expired event sessions are released before the users that CheckObjectDestroy queued.
            _ClientEventStore.DisposeUnusedSessions();

			DisposeUnusedUsers();
        }

        /// <summary>
        /// Moves the expiry to now plus iSeconds. A keep-alive is sent only for values above 1, so
        /// the 0 or 1 that CheckObjectDestroy passes when few users remain never contacts the
        /// server. Example: 30 makes the client expire 30 seconds from now and refreshes the server
        /// session.
        /// </summary>
        public void UpdateClientLifeTime(int iSeconds = 30)
        {
            // update destroy timer
            m_dtObjectDestroy = DateTime.UtcNow.AddSeconds(iSeconds);
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("UpdateClientLifeTime [AdditionalTime={0}sec] {1}", iSeconds, ToLogString());

            // Add additional server connection time
            if (iSeconds > 1)
                SrvConnectSessionKeepAlive();
        }

        /// <summary>
        /// Handler for the connection's SrvDisconnect event. It acts only in ONLINE or ONEWAY.
        /// During Disconnect the status is DISCONNECT, and it is INIT after Disconnect ends, so a
        /// stop started locally never raises ConnectionLost. The status is set to INIT before the
        /// event is raised, so handlers and later Login calls see the client as disconnected.
        /// </summary>
        private void connectionState_Disconnect(object sender, ConnectionStateEventArgs argument)
        {
            E_STATUSTYP currentConnectionStatus;
            lock (_syncrootClient)
            {
                currentConnectionStatus = eConnectionStatus;
                if (currentConnectionStatus == E_STATUSTYP.STATUS_ONLINE || currentConnectionStatus == E_STATUSTYP.STATUS_ONEWAY)
                {
                    // Client is disconnect from Server - maybe due to network connection lost.
                    eConnectionStatus = E_STATUSTYP.STATUS_INIT;
                    // Keeps the server's reason text in m_Error for the log line below.
                    m_Error = new ErrorInfo(-10L, -1L, argument.sReason, E_ERRORSOURCE.ERROR_CLIENT);
                    m_Log.Info("connectionState_Disconnect {0} {1}", m_Error.GetError4Log(), ToLogString());
                    OnConnectionLost();
                }
            }
        }

        /// <summary>
        /// The handler is copied into a local variable, so an unsubscribe between the null check
        /// and the call cannot cause a NullReferenceException.
        /// </summary>
        private void OnConnectionLost()
        {
            EventHandler handler = ConnectionLost;
            if (handler != null)
            {
                EventArgs args = new EventArgs();
                handler(this, args);
            }
        }

        private void OnConnectionEstablish()
        {
            // The timestamp is set before handlers run, so they already see the new connection
            // time.
            ServerConnectionEstablishedTimestamp = DateTime.UtcNow;
            EventHandler handler = ConnectionEstablish;
            if (handler != null)
            {
                EventArgs args = new EventArgs();
                handler(this, args);
            }
        }

        /// <summary>
        /// In ONLINE, the status moves to DISCONNECT and the client logs off. Only a successful
        /// logoff leads to Disconnect, which leaves the status at INIT. If the logoff fails, the
        /// status stays DISCONNECT and false is returned. ONEWAY is simply disconnected. Any other
        /// status returns true without touching the connection.
        /// </summary>
        internal bool LogoffAndDisconnect()
        {
            bool bSucceeded;
            ErrorInfo error4User;
            lock (_syncrootClient)
            {
                m_Log.Info("LogoffAndDisconnect Close Server Connection ({0})", ToLogString());
                bSucceeded = true;
                if (eConnectionStatus == E_STATUSTYP.STATUS_ONLINE)
                {
                    eConnectionStatus = E_STATUSTYP.STATUS_DISCONNECT;
                    bSucceeded = _Connection.Logoff(this, out error4User);
                    if (bSucceeded)
                        Disconnect();
                }

                // This is checked after the ONLINE branch. A successful logoff has already reset
                // the status to INIT, so the connection is not stopped twice.
                if (eConnectionStatus == E_STATUSTYP.STATUS_ONEWAY)
                    Disconnect();

                return bSucceeded;
            }
        }
        #endregion

        #region Login/Authentification
        /// <summary>
        /// Checks a login attempt against the stored settings. The port must match exactly, the
        /// password must match ordinally, and the host name must match ignoring case. Anonymous
        /// requests skip the user name but need a client that negotiated anonymously; all other
        /// requests compare the user name ignoring case. lError stays -13 on any mismatch and
        /// becomes 0 only when every check passes. The stored host was trimmed, so an input with
        /// surrounding spaces does not match.
        /// </summary>
        internal bool VerifyCredentials(string sLogin, string sPwd, string sUCServer, int iPort, E_AUTHENTIFICATION_TYPE authentificationType, out long lError)
        {
            lError = -13L;

            if (!iPortnumber.Equals(iPort))
                return false;

            if (!sPassword.Equals(sPwd))
                return false;

            if (!sHostname.Equals(sUCServer, StringComparison.InvariantCultureIgnoreCase))
                return false;

            if (authentificationType == E_AUTHENTIFICATION_TYPE.ANONYMOUS)
            {
                if (!this.IsAnonymousClient)
                    return false;
            }
            else
            {
                if (!sUserName.Equals(sLogin, StringComparison.InvariantCultureIgnoreCase))
                    return false;
            }

            lError = 0L;
            return true;
        }

        /// <summary>
        /// Null and empty are treated as the same value, so "" matches a stored null password. Any
        /// other value needs an exact ordinal match.
        /// </summary>
        internal bool VerifyPassword(string sPwd)
        {
            if (string.IsNullOrEmpty(sPwd))
                return string.IsNullOrEmpty(_sPassword);

            if (sPwd.Equals(_sPassword))
                return true;

            return false;
        }

        /// <summary>
        /// Runs only after Connect. It fails with its own ErrorInfo in INIT, in ONLINE or while the
        /// server reports a busy timeout. Otherwise it calls Logon, where any nonzero result is a
        /// failure with the error that Logon filled in. On success it keeps the contact id, builds
        /// the controllers and only then sets ONLINE.
        /// </summary>
        internal bool Login(out ErrorInfo error4User)
        {
            lock (_syncrootClient)
            {
                // Session is not connected to Server.
                if (eConnectionStatus == E_STATUSTYP.STATUS_INIT)
                {
                    error4User = new ErrorInfo(-8L, 0L, "Client is disconnected", E_ERRORSOURCE.ERROR_CLIENT);
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("{0} {1}", error4User.GetError4Log(), ToLogString());
                    return false;
                }
                // Client is already logged in - should be stopped.
                if (eConnectionStatus == E_STATUSTYP.STATUS_ONLINE)
                {
                    error4User = new ErrorInfo(-9L, 0L, "Client is online", E_ERRORSOURCE.ERROR_CLIENT);
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("{0} {1}", error4User.GetError4Log(), ToLogString());
                    return false;
                }

                // return info to user / contact can not be operated right now.
                if (_Connection.iServerBusyTimeout > 0)
                {
                    m_Log.Info("UCServer is Busy waiting {0} sec. ({1})", _Connection.iServerBusyTimeout, ToLogString());
                    long timeout = (long)_Connection.iServerBusyTimeout;
                    error4User = new ErrorInfo(-3L, timeout, "Server is busy for " + timeout + " sec", E_ERRORSOURCE.ERROR_CLIENT);
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("{0} {1}", error4User.GetError4Log(), ToLogString());
                    return false;
                }

                Model.Contact myContact;
                long iOnlineState = _Connection.Logon(this, out myContact, out error4User);

                if (iOnlineState != 0L)
                {
                    m_Log.Error("Error in ClientLogin {0} [Server={1}:{2}] {3}", error4User.GetError4Log(), sHostname, iPortnumber, ToLogString());
                    return false;
                }

                // A null contact leaves the previous contact id in place. CreateControllers still
                // runs and receives the null contact.
                if (myContact != null)
                    _sContactId = myContact.sContactId;
                CreateControllers(myContact);
                eConnectionStatus = E_STATUSTYP.STATUS_ONLINE;
                m_Log.Info("Server Logon successful {0}", ToLogString());
                return true;
            }
        }
        #endregion

        #region public connect/disconnect functions
        /// <summary>
        /// Runs the handshake steps in order, and each step runs only if the previous one
        /// succeeded. Any failure logs the error, calls Disconnect, and leaves the connection
        /// stopped and the status INIT. Negotiation is always non-anonymous here. On success the
        /// return value is the keep-alive result, so it can be false even though the status is
        /// ONEWAY and ConnectionEstablish has been raised.
        /// </summary>
        internal bool Connect(E_CLIENTAPPID clientAppId, bool bServer2Server, out ErrorInfo error4User)
        {
            bool bSucceeded;
            lock (_syncrootClient)
            {
                bSucceeded = false;
                error4User = null;

                // The app id is set before the handshake, so it is stored even if a later step
                // fails.
                ClientAppId = clientAppId;

                if (SrvConnectTransportLayer(out error4User))
                {
                    if (SrvConnectNegotiate(bServer2Server, false, null, out error4User))
                    {
                        if (SrvConnectCheckTLS(out error4User))
                        {
                            if (SrvConnectSetClientAuthentication(clientAppId, out error4User))
                            {
                                bSucceeded = SrvConnectSessionKeepAlive();
                                eConnectionStatus = E_STATUSTYP.STATUS_ONEWAY;
                                if (m_Log.IsDebugEnabled)
                                    m_Log.Debug("Server Connect Client {0}", ToLogString());
                                _Connection.SrvDisconnect += new SrvDisconnectHandler(connectionState_Disconnect);
                                OnConnectionEstablish();
                            }
                            else
                            {
                                if (m_Log.IsDebugEnabled)
                                    m_Log.Debug("Error while SrvConnectSetClientAuthentication server ({0}) {1} ", ToLogString(), error4User);
                                bSucceeded = false;
                                Disconnect();
                            }
                        }
                        else
                        {
                            if (m_Log.IsDebugEnabled)
                                m_Log.Debug("Error while SrvConnectCheckTLS server ({0}) {1} ", ToLogString(), error4User);
                            bSucceeded = false;
                            Disconnect();
                        }
                    }
                    else
                    {
                        if (m_Log.IsDebugEnabled)
                            m_Log.Debug("Error while SrvConnectNegotiate server ({0}) {1} ", ToLogString(), error4User);
                        bSucceeded = false;
                        Disconnect();
                    }
                }
                else
                {
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("Error while SrvConnectTransportLayer ({0}) {1} ", ToLogString(), error4User);
                    bSucceeded = false;
                    Disconnect();
                }

                return bSucceeded;
            }
        }

        /// <summary>
        /// Creates the SrvConnection only once; later calls reuse it, including calls made after
        /// Disconnect. A zero result means success: the status becomes ONEWAY, disconnect
        /// notifications are hooked and ConnectionEstablish is raised. Any other result stops the
        /// connection, resets the status to INIT and builds an ErrorInfo from the result code and
        /// the connection's last error text and source.
        /// </summary>
        internal bool SrvConnectTransportLayer(out ErrorInfo error4User)
        {
            lock (_syncrootClient)
            {
                bool bSucceeded = false;

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("SrvConnectTransportLayer {0}", ToLogString());

                error4User = null;
                if (_Connection == null)
                {
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("SrvConnectTransportLayer/CreateSrvConnection {0}", ToLogString());
                    _Connection = new SrvConnection(sHostname, _iPortnumber, _userDeviceID, _userDeviceName);
                }

                long returnValue = _Connection.ConnectTransportLayer();

                if (returnValue == 0L)
                {
                    eConnectionStatus = E_STATUSTYP.STATUS_ONEWAY;

                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("Server Connect Client {0}", ToLogString());
                    _Connection.SrvDisconnect += new SrvDisconnectHandler(connectionState_Disconnect);

                    bSucceeded = true;
                    OnConnectionEstablish();
                }
                else
                {
                    _Connection.Stop();
                    eConnectionStatus = E_STATUSTYP.STATUS_INIT;

                    error4User = new ErrorInfo(returnValue, -1L, _Connection.sLastErrorString, _Connection.eErrorSource);
                    m_Log.Error("Error while SrvConnectTransportLayer ({0}) {1} ", ToLogString(), error4User);
                }

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("SrvConnectTransportLayer [Success={0}] {1} ", bSucceeded, ToLogString());
                return bSucceeded;
            }
        }

        /// <summary>
        /// A nonzero result from the server is turned into an ErrorInfo. On success the anonymous
        /// flag is reset to false first. With anonymous login, the client takes the user name that
        /// the server assigned, clears the password and switches to SIMPLE_CRYPT, which later lets
        /// VerifyCredentials accept anonymous requests.
        /// </summary>
        internal bool SrvConnectNegotiate(bool bServer2Server, bool bUseAnonymousLogin, string anonymousHintData, out ErrorInfo error4User)
        {
            lock (_syncrootClient)
            {
                bool bSucceeded = false;
                error4User = null;
                long returnValue = _Connection.NegotiateServerConnection(bServer2Server, bUseAnonymousLogin, anonymousHintData);
                string sAnonymousLog = string.Empty;
                if (returnValue != 0L)
                {
                    error4User = new ErrorInfo(returnValue, -1L, _Connection.sLastErrorString, _Connection.eErrorSource);
                    m_Log.Error("Error while NegotiateServerConnection ({0}) {1} ", ToLogString(), error4User);
                }
                else
                {
                    bSucceeded = true;

                    IsAnonymousClient = false;
                    if (bUseAnonymousLogin)
                    {
                        sAnonymousHintData = anonymousHintData;

                        sUserName = _Connection.AnonymousUsername;
                        sPassword = string.Empty;
                        AuthType = E_AUTHENTIFICATION_TYPE.SIMPLE_CRYPT;
                        sAnonymousLog = string.Format(" [Anonymous={0}/{1}:{2}]", bUseAnonymousLogin, sAnonymousHintData, sUserName);

                        IsAnonymousClient = true;
                    }
                }

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("SrvConnectNegotiate [Success={0}]{1} {2}", bSucceeded, sAnonymousLog, ToLogString());
                return bSucceeded;
            }
        }

        /// <summary>
        /// Asks the connection to apply the configured TLS option. A refusal is reported with code
        /// -1 and the connection's last error text and source.
        /// </summary>
        internal bool SrvConnectCheckTLS(out ErrorInfo error4User)
        {
            error4User = null;
            if (!_Connection.CheckStartTLS(TlsSecurityOption))
            {
                error4User = new ErrorInfo(-1L, -1L, _Connection.sLastErrorString, _Connection.eErrorSource);
                return false;
            }

            return true;
        }

        /// <summary>
        /// ClientAppId is recorded before the server call, so it holds the requested id even when
        /// authentication fails. A nonzero server result becomes an ErrorInfo.
        /// </summary>
        internal bool SrvConnectSetClientAuthentication(E_CLIENTAPPID clientAppId, out ErrorInfo error4User)
        {
            lock (_syncrootClient)
            {
                bool bSucceeded = false;

                error4User = null;

                ClientAppId = clientAppId;

                long returnValue = _Connection.SetClientAuthentication(clientAppId);
                if (returnValue != 0L)
                {
                    error4User = new ErrorInfo(returnValue, -1L, _Connection.sLastErrorString, _Connection.eErrorSource);
                    m_Log.Error("Error while SrvConnectSetClientAuthentication ({0}) {1} ", ToLogString(), error4User);
                }
                else
                {
                    bSucceeded = true;
                }

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("SrvConnectSetClientAuthentication [Success={0}] {1} ", bSucceeded, ToLogString());
                return bSucceeded;
            }
        }

        /// <summary>
        /// Returns false while no connection exists. The call waits for a server reply only in
        /// ONEWAY or ONLINE; in INIT or DISCONNECT it returns without waiting.
        /// </summary>
        internal bool SrvConnectSessionKeepAlive()
        {
            lock (_syncrootClient)
            {
                bool bSucceeded = false;

                if (_Connection != null)
                {
                    bool fWait4Response = true;
                    E_STATUSTYP currentStatus = eConnectionStatus;
                    if (currentStatus == E_STATUSTYP.STATUS_INIT || currentStatus == E_STATUSTYP.STATUS_DISCONNECT)
                        fWait4Response = false;

                    bSucceeded = _Connection.SessionKeepAlive(fWait4Response);
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("SrvConnectSessionKeepAlive [Success={0}] {1} ", bSucceeded, ToLogString());
                }

                return bSucceeded;
            }
        }

        /// <summary>
        /// The status is DISCONNECT while Stop runs, so a SrvDisconnect notification caused by the
        /// stop is ignored by connectionState_Disconnect. An exception from Stop is logged and not
        /// rethrown. The finally block always unhooks the handler and ends in INIT. Unhooking with
        /// a new delegate works because delegates compare equal by target and method.
        /// </summary>
        internal void Disconnect()
        {
            lock (_syncrootClient)
            {
                eConnectionStatus = E_STATUSTYP.STATUS_DISCONNECT;
                try
                {
                    try
                    {
                        if (!_Connection.Stop())
                        {
                            m_Log.Warn("Client Disconnect - connection was NOT stopped: {0}", ToLogString());
                        }
                        else
                            if (m_Log.IsDebugEnabled)
                                m_Log.Debug("Client Disconnect - connection was stopped: {0}", ToLogString());
                    }
                    catch (Exception ex)
                    {
                        m_Log.WarnException("Client Disconnect Exception: " + ToLogString(), ex);
                    }
                }
                finally
                {
                    if (_Connection != null)
                        _Connection.SrvDisconnect -= new SrvDisconnectHandler(connectionState_Disconnect);
                    eConnectionStatus = E_STATUSTYP.STATUS_INIT;
                }
            }
        }
        #endregion

        #region Initialize Controllers
        /// <summary>
        /// Creates one controller of each kind for the logged-on contact and appends each to
        /// m_Controllers, so CleanupControllers later disposes them in this creation order. The two
        /// content controllers overwrite any instances created earlier by the lazy properties.
        /// </summary>
        private void CreateControllers(Model.Contact myContact)
        {
            lock (_syncrootClient)
            {
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("CreateControllers: {0}", ToLogString());
                lock (((ICollection)m_Controllers).SyncRoot)
                {
                    _MyContactController = new MyContactController(this, myContact);
                    m_Controllers.Add(_MyContactController);
                    _ContactController = new ContactController(this);
                    m_Controllers.Add(_ContactController);
                    _ContactStatusController = new ContactStatusController(this);
                    m_Controllers.Add(_ContactStatusController);
                    _ClientCapabilitiesController = new ClientCapabilitiesController(this);
                    m_Controllers.Add(_ClientCapabilitiesController);
                    _LineController = new LineController(this);
                    m_Controllers.Add(_LineController);
                    _JournalController = new JournalController(this);
                    m_Controllers.Add(_JournalController);
                    _AppointmentController = new AppointmentController(this);
                    m_Controllers.Add(_AppointmentController);
                    _ActivityController = new ActivityController(this);
                    m_Controllers.Add(_ActivityController);
                    _ConversationController = new ConversationController(this);
                    m_Controllers.Add(_ConversationController);
                    _AVCallController = new AVCallController(this);
                    m_Controllers.Add(_AVCallController);
                    _TaskController = new TaskController(this);
                    m_Controllers.Add(_TaskController);
                    _ServerSettingsController = new ServerSettingsController(this);
                    m_Controllers.Add(_ServerSettingsController);
                    _AdminController = new Admin.AdminController(this);
                    m_Controllers.Add(_AdminController);
                    m_ClientContentXMLController = new ClientContentXMLController(this);
                    m_Controllers.Add(m_ClientContentXMLController);
                    m_ClientContentController = new ClientContentController(this);
                    m_Controllers.Add(m_ClientContentController);
                    _DynamicRightsController = new DynamicRightsController(this);
                    m_Controllers.Add(_DynamicRightsController);
                }
            }
        }

        /// <summary>
        /// Calls CleanUp and then Dispose on each controller in creation order, skipping null
        /// entries, and then empties the list. Both locks are taken in the same order as in
        /// CreateControllers.
        /// </summary>
        private void CleanupControllers()
        {
            lock (_syncrootClient)
            {
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("CleanupControllers: {0}", ToLogString());
                lock (((ICollection)m_Controllers).SyncRoot)
                {
                    for (int i = 0; i < m_Controllers.Count; i++)
                    {
                        ControllerBase controller = m_Controllers[i];
                        if (controller != null)
                        {
                            controller.CleanUp();
                            controller.Dispose();
                        }
                    }
                    m_Controllers.Clear();
                }
            }
        }
        #endregion

        #region store events
        /// <summary>
        /// Storing is off by default. Unless _bStoreEvents is true, the event is dropped and false
        /// is returned. Otherwise the result comes from the event store.
        /// </summary>
        internal bool AddEvent(object eventObject, EventArgs eventArgument, E_UCEVENTSTORE_ARG_TYPE type)
        {
            if (!_bStoreEvents)
                return false;

            bool bExists = _ClientEventStore.AddEvent(eventObject, eventArgument, type);
            return bExists;
        }
        #endregion


        #region internal hash info

        /// <summary>
        /// Joins the seven values with '#', lowercasing host and user, and hashes the text with
        /// ToSHA1Hash. Enums appear as their member names. Example: host "ucs", port 7225, user
        /// "user1", empty hint, SIMPLE_CRYPT and TLS_Secured give
        /// "ucs#7225#user1##SIMPLE_CRYPT#TLS_Secured#&lt;device guid&gt;" before hashing. Because
        /// it is static, the key can be computed without a Client instance.
        /// </summary>
        internal static string CreateClientHashKey(string pHostName, int pHostPort, string pUserName, string sAnonymousHintData, E_AUTHENTIFICATION_TYPE pAuthentificationType, E_TLSSecurityOption tlsSecurityOption, Guid pDeviceId)
        {
            string sHashedPassword = String.Format("{0}#{1}#{2}#{3}#{4}#{5}#{6}", pHostName.ToLower(), pHostPort, pUserName.ToLower(), sAnonymousHintData, pAuthentificationType, tlsSecurityOption, pDeviceId.ToString()).ToSHA1Hash();
            return sHashedPassword;
        }

        /// <summary>
        /// Computed once with double-checked locking and then cached for the life of the client.
        /// </summary>
        internal string GetClientHashKey()
        {
            if (m_sClientHashKey == null)
            {
                lock (_syncrootClient)
                {
                    if (m_sClientHashKey == null)
                    {
                        m_sClientHashKey = CreateClientHashKey(sHostname, iPortnumber, sUserName, sAnonymousHintData, AuthType, TlsSecurityOption, _userDeviceID);
                    }
                }
            }

            return m_sClientHashKey;
        }

        /// <summary>
        /// Builds "[(ClientId=...) (ConnId=...@host:port) (DeviceId=...) STATUS]". ConnId is empty
        /// before a connection exists. Any exception is logged at debug level and the partly built
        /// text is returned, so logging calls never fail because of this method.
        /// </summary>
        internal string ToLogString()
        {
            string sOutput = string.Empty;
            try
            {
                string sClientHashKey = GetClientHashKey();
                string clientIDValue = string.Format("(ClientId={0}/{1}:{2}) ", ID, sClientHashKey, sUserName);
                string serverConIDValue = string.Format("(ConnId={0}@{1}:{2}) ", ServerConnectionId, sHostname, iPortnumber);
                string deviceID = string.Format("(DeviceId={0}) ", _userDeviceID);
                sOutput = clientIDValue + serverConIDValue + deviceID;
                string sValue4Log = eConnectionStatus.ToString();
                sOutput += sValue4Log;
            }
            catch (Exception exc)
            {
                m_Log.DebugException("Error receiving eConnectionStatus " + sOutput, exc);
            }

            return string.Format("[{0}]", sOutput);
        }
        #endregion


        #region User Handling
        /// <summary>
        /// Looks up a user by its object identifier. A stopped user is treated as not found. With
        /// bSetLastUsed, a found user's lifetime is extended by 30 seconds while the lock is held.
        /// A null identifier makes the Dictionary lookup throw ArgumentNullException.
        /// </summary>
        internal bool TryGetUser(string sUserObjectIdentifier, bool bSetLastUsed, out User user)
        {
            bool bFoundUser = false;
            user = null;
            if (m_Log.IsTraceEnabled)
                m_Log.Trace("TryGetUser [Hash={0}]", sUserObjectIdentifier);

            User foundUser;
            lock (((ICollection)m_ActiveUsersByObjRef).SyncRoot)
            {
                if (m_ActiveUsersByObjRef.ContainsKey(sUserObjectIdentifier))
                {
                    foundUser = m_ActiveUsersByObjRef[sUserObjectIdentifier];
                    if (!foundUser.bObjectStopped)
                    {
                        if (bSetLastUsed)
                            foundUser.UpdateUserLifeTime(30);
                        user = foundUser;
                    }
                }
            }

            bFoundUser = (user != null);
            if (bFoundUser)
            {
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("TryGetUser [Hash={0}] found {1} ", sUserObjectIdentifier, user.ToLogString());
            }
            else
            {
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("TryGetUser [Hash={0}] found no user!", sUserObjectIdentifier);
            }
            return bFoundUser;
        }

        /// <summary>
        /// Extends the client's life to 30 seconds and sends a keep-alive. The user is then stored
        /// under its Id and under its ObjectIdentifier, replacing any entry with the same key. The
        /// two maps are locked one after the other, not nested, so a reader may briefly find the
        /// user in only one of them.
        /// </summary>
        internal void RegisterUser(User user)
        {
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Client/RegisterUser {0} {1}", user.ToLogString(), ToLogString());

            // user was found or created for this client --> set lifetime to default value
            UpdateClientLifeTime(30);

            Guid id = user.Id;
            lock (((ICollection)m_ActiveUsersById).SyncRoot)
            {
                if (!m_ActiveUsersById.ContainsKey(user.Id))
                {
                    m_ActiveUsersById.Add(id, user);
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("ActiveUsers add/new {0} [Count={1}] {2}", user.ToLogString(), m_ActiveUsersById.Count, ToLogString());
                }
                else
                {
                    m_ActiveUsersById[id] = user;
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("ActiveUsers add/update {0} [Count={1}] {2}", user.ToLogString(), m_ActiveUsersById.Count, ToLogString());
                }
            }

            lock (((ICollection)m_ActiveUsersByObjRef).SyncRoot)
            {
                if (!m_ActiveUsersByObjRef.ContainsKey(user.ObjectIdentifier))
                {
                    m_ActiveUsersByObjRef.Add(user.ObjectIdentifier, user);
                }
                else
                {
                    m_ActiveUsersByObjRef[user.ObjectIdentifier] = user;
                }
            }

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("Client/RegisterUser succeeded {0} {1}", user.ToLogString(), ToLogString());
        }

        /// <summary>
        /// For Analytic/Service purpose we will read the current status of the client for the user
        /// </summary>
        /// <param name="clientID"></param>
        /// <param name="dtUser"></param>
        /// <param name="dtSearch"></param>
        internal void GetUsers4Analyse(Guid clientID, DataTable dtUser, DataTable dtSearch)
        {
            Dictionary<Guid, User> users = this.m_ActiveUsersById;
            foreach (KeyValuePair<Guid, User> pair in users)
            {
                User user = pair.Value;
                DateTime dtDestroy = user.m_dtObjectDestroy;

                E_CONTACT_STATE_PRIMARY eContactStatePrimary = E_CONTACT_STATE_PRIMARY.UNCONTROLLED;
                E_CONTACT_STATES_ADDITIONAL eContactStatesAdditional = E_CONTACT_STATES_ADDITIONAL.UNSET;

                if (_MyContactController != null && _MyContactController._Contact != null)
                {
                    eContactStatePrimary = Common.GetContactPresenceState(_MyContactController._Contact.lPresenceState);
                    eContactStatesAdditional = Common.GetContactPresenceStatesAdditional(_MyContactController._Contact.lPresenceState);
                }

                string sPresence = string.Format("{0} {1}", eContactStatePrimary.ToString(), eContactStatesAdditional.ToString());

                int iOpendContactCount = 0;
                if (_ContactController != null)
                    iOpendContactCount = _ContactController.iOpendContactsCount;

                // The last value is true while the user is not stopped.
                dtUser.Rows.Add(clientID.ToString(), user.Id.ToString(), user.sContactId, sPresence, iOpendContactCount, user.m_dtObjectDestroy.ToString("yyyy/MM/ddTHH:mm:ss"), dtDestroy.ToString("yyyy/MM/ddTHH:mm:ss"), (!user.bObjectStopped));

                if (user._Client != null && user._Client._ContactStatusController != null)
                {
                    List<long> allIDs = user._Client._ContactStatusController.GetAllSearchIDs();
                    foreach (long lItem in allIDs)
                    {
                        Guid sessionId;
                        if (!user._Client._ContactStatusController.TryGetSearchId(lItem, out sessionId))
                            sessionId = Guid.Empty;

                        dtSearch.Rows.Add(user.Id.ToString(), user.sContactId, lItem, sessionId.ToString());
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// One NLog logger shared by all Client instances.
        /// </summary>
        private static Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Starts in INIT. Because the field is volatile, the unlocked getter sees the latest value
        /// written under the lock.
        /// </summary>
        private volatile E_STATUSTYP m_eClientConnectionStatus = E_STATUSTYP.STATUS_INIT;

        /// <summary>
        /// Users kept alive by lifetime. Only CheckObjectDestroy removes entries, and Dispose
        /// clears them all.
        /// </summary>
        private volatile Dictionary<Guid, User> m_ActiveUsersById = new Dictionary<Guid, User>();
        /// <summary>
        /// Users already removed from the active map and waiting for DisposeUnusedUsers.
        /// </summary>
        private volatile Dictionary<Guid, User> m_Users2Destroy = new Dictionary<Guid, User>();
        /// <summary>
        /// The same users keyed by object identifier for TryGetUser. CheckObjectDestroy does not
        /// remove entries from this map.
        /// </summary>
        private volatile Dictionary<string, User> m_ActiveUsersByObjRef = new Dictionary<string, User>();

        private volatile E_AUTHENTIFICATION_TYPE _authType = E_AUTHENTIFICATION_TYPE.SIMPLE_CRYPT;
        private E_TLSSecurityOption _TlsSecurityOption = E_TLSSecurityOption.TLS_Secured;
        private volatile bool _bIsAnonymousClient = false;
        private volatile string _sAnonymousHintData = string.Empty;
        private readonly Guid _sID;
        private readonly string _sHostname;
        private readonly int _iPortnumber;
        private string _sUsername;
        private string _sPassword;
        internal readonly Guid _userDeviceID;
        internal readonly string _userDeviceName;
        /// <summary>
        /// Stays DateTime.MinValue until the first successful transport connect.
        /// </summary>
        private DateTime m_dtServerConnectionEstablishedTimestamp = DateTime.MinValue;


        /// <summary>
        /// Null until SrvConnectTransportLayer runs, and kept after Disconnect so later connects
        /// reuse it.
        /// </summary>
        internal volatile SrvConnection _Connection;
        internal volatile MyContactController _MyContactController;
        internal volatile ContactController _ContactController;
        internal volatile LineController _LineController;
        internal volatile JournalController _JournalController;
        internal volatile AppointmentController _AppointmentController;
        internal volatile ActivityController _ActivityController;
        internal volatile ConversationController _ConversationController;
        internal volatile AVCallController _AVCallController;
        internal volatile TaskController _TaskController;
        internal volatile ServerSettingsController _ServerSettingsController;
        internal volatile DynamicRightsController _DynamicRightsController;
        internal volatile Admin.AdminController _AdminController;
        internal volatile ContactStatusController _ContactStatusController;
        internal volatile ClientCapabilitiesController _ClientCapabilitiesController;
        private volatile ClientContentXMLController m_ClientContentXMLController;
        private volatile ClientContentController m_ClientContentController;


        /// <summary>
        /// Filled in creation order by CreateControllers and emptied by CleanupControllers.
        /// </summary>
        private volatile List<ControllerBase> m_Controllers = new List<ControllerBase>();
        private ErrorInfo m_Error;
        private E_CLIENTAPPID m_oClientAppId = E_CLIENTAPPID.MOBILE_SDK;

        /// <summary>
        /// Guards connection state, the handshake steps and controller setup. Monitor locks are
        /// reentrant, so Connect can call the step methods that take the same lock.
        /// </summary>
        private volatile object _syncrootClient = new object();

        private string m_sContactId = string.Empty;

        /// <summary>
        /// Off by default, so AddEvent drops events until this is set.
        /// </summary>
        internal bool _bStoreEvents = false;
        internal volatile ClientEventStorage _ClientEventStore;
        internal bool _bUseAutoLogOffTimer = false;

        /// <summary>
        /// Set by the constructor through GetClientHashKey and not changed afterwards.
        /// </summary>
        private volatile string m_sClientHashKey = null;
    }
}
