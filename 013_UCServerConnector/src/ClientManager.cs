/*
 * Keeps one process-wide registry of connected clients, keyed by a hash built from server, port,
 * user name, anonymous hint, authentication type, TLS option and device id. GetClientLock hands
 * out a per-key lock object that callers can hold around the client steps. Those steps reuse a
 * registered client through GetActiveClient or GetUser, or build one through CreateNewClient or
 * CreateNewAnonymousClient, which connect, log in and then register it. Each lookup through
 * TryGetClient and each registration refreshes the client's lifetime. A one-shot timer, re-armed
 * after each pass, removes the clients whose CheckObjectDestroy reports true and disposes them
 * outside the registry lock.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Threading;

using NLog;
using Jallavik.Shared.Common;


namespace UCServerConnector
{
    /// <summary>
    /// Sealed singleton with a private constructor, so instances come only from Instance. Dispose
    /// clears m_Instance, so the next Instance read creates a fresh manager together with a fresh
    /// timer.
    /// </summary>
    public sealed class ClientManager : IDisposable
    {
        #region _member_
        private static Logger m_Log = LogManager.GetCurrentClassLogger();
        //-------------------------------------------------------------------------------
        private static volatile ClientManager m_Instance = null;
        /// <summary>
        /// Guards creation in Instance and the reset of m_Instance in Dispose, so building a new
        /// manager and clearing the field do not interleave.
        /// </summary>
        private static readonly object _syncroot4Instance = new object();

        /// <summary>
        /// Period of the cleanup pass in milliseconds: 31 * 1000 = 31000. Without triggers the
        /// timer fires about every 31 seconds, counted from the end of the previous pass, because
        /// each pass re-arms the timer only when it finishes.
        /// </summary>
        private const int iTimeOutCheckCyclicIntervall = 31 * 1000;

        /// <summary>
        /// One lock object per lock identifier, created on first request and reused afterwards.
        /// Every access in this class goes through the collection's SyncRoot, so two threads asking
        /// for the same identifier receive the same object.
        /// </summary>
        private volatile Dictionary<string, Eventing.ClientLockObject> m_clientLocks = new Dictionary<string, Eventing.ClientLockObject>();

        //-------------------------------------------------------------------------------
        /// <summary>
        /// Known clients are operating in the system: a client is defined by the destination server and a user identifier
        /// </summary>
        private volatile Dictionary<string, Client> m_ActiveClients = new Dictionary<string, Client>();

        /// <summary>
        /// Collect list of user, which are scheduled to destroy
        /// </summary>
        private volatile List<Guid> m_cleanupUserDevices = new List<Guid>();

        /// <summary>
        /// Drives LogOffTimerTimerAction. It is created in the constructor, rescheduled by the
        /// triggers and by each pass, and stopped only in Dispose.
        /// </summary>
        private volatile System.Threading.Timer m_LogOffTimer = null;

        
        private ClientManager()
        {
            // A period of -1 disables periodic signalling, so the timer fires once after 31000 ms.
            // Each later firing comes from the Change call at the end of LogOffTimerTimerAction or
            // from the two trigger methods.
            m_LogOffTimer = new System.Threading.Timer(LogOffTimerTimerAction, this, iTimeOutCheckCyclicIntervall, -1);
        }//CCClientManager





        /// <summary>
        /// Singleton instance variable
        /// </summary>
        /// <returns></returns>
        public static ClientManager Instance
        {
            get
            {
                // The outer null test avoids taking the lock on every read once the instance
                // exists. The inner test inside the lock stops a second thread that waited on the
                // lock from building another manager. Because m_Instance is volatile, readers that
                // skip the lock see the finished object.
                if (m_Instance == null)
                {
                    lock (_syncroot4Instance)
                    {
                        if (m_Instance == null)
                        {
                            m_Instance = new ClientManager();
                        }
                    }
                }
                return m_Instance;
            }// get
        }//GetInstance



        /// <summary>
        /// Removes the lock object for an identifier, and an unknown identifier is ignored. A later
        /// GetClientLockObject call with the same identifier creates a new, separate object, so
        /// holders of the old object no longer share it with new callers.
        /// </summary>
        internal void DestroyClientLockObject(string strLockIdentifier)
        {
            lock (((ICollection)m_clientLocks).SyncRoot)
            {
                if (m_clientLocks.ContainsKey(strLockIdentifier))
                {
                    m_clientLocks.Remove(strLockIdentifier);
                }
            }
        }//DestroyClientLockObject



        /// <summary>
        /// Returns the lock object for an identifier, creating and storing one when none exists.
        /// The lookup and the insert run under one lock, so concurrent first requests for one key
        /// cannot store two different objects.
        /// </summary>
        internal Eventing.ClientLockObject GetClientLockObject(string sLockIdentifier)
        {
            Eventing.ClientLockObject clientLockObject = null;

            lock (((ICollection)m_clientLocks).SyncRoot)
            {
                if (m_clientLocks.ContainsKey(sLockIdentifier))
                {
                    clientLockObject = m_clientLocks[sLockIdentifier];
                }
                else
                {
                    clientLockObject = new Eventing.ClientLockObject(sLockIdentifier);
                    // The new object is stored before the lock is released, so the next caller for
                    // this identifier finds it and does not create another.
                    m_clientLocks.Add(sLockIdentifier, clientLockObject);
                }
            }
            return clientLockObject;
        }//GetClientLockObject



        public IDisposable GetClientLock(string sLockIdentifier)
        {
            // Two timestamps split the cost. The total time covers fetching or creating the lock
            // object plus the wait, while the lock wait time covers only GetLock. Example: 2 ms in
            // GetClientLockObject and 40 ms in GetLock log as 42ms total with lockWaitTime=40ms.
            DateTime dtStart_Q = DateTime.UtcNow;
            Eventing.ClientLockObject cllo = GetClientLockObject(sLockIdentifier);

            DateTime dtStart_LockWait = DateTime.UtcNow;
            IDisposable disposable = cllo.GetLock();
            if(m_Log.IsDebugEnabled)
            {
                DateTime dtEnd = DateTime.UtcNow;
                TimeSpan tsLockWaitTime = dtEnd - dtStart_LockWait;
                TimeSpan tsTotalWaitTime = dtEnd - dtStart_Q;
                m_Log.Debug("GetClientLock(Id={0}) in {1}ms (lockWaitTime={2}ms)",
                                             sLockIdentifier,
                                             tsTotalWaitTime.TotalMilliseconds,
                                             tsLockWaitTime.TotalMilliseconds);
            }
            // Returns whatever GetLock produced, without wrapping it.
            return disposable;
        }//GetClientLock



        public IDisposable GetClientLock(User user)
        {
            string strUserName = string.Empty;
            // When the user already has a client attached, that client's own hash key serves as
            // the lock identifier. Otherwise an identifier is built from the user's login fields,
            // with a null user name turned into an empty string.
            if(user._Client != null)
            {
                strUserName = user._Client.GetClientHashKey();
            }
            else 
            {
                strUserName = GetClientLockIdentifier(user.LoginUCServer,            // [hostname] or [ip-Adresse]
                                                      user._UCServerPort,
                                                      user.LoginUserName ?? "",      //[Username as login]
                                                      user.LoginUserAnonymousHintData,
                                                      user._eAuthentificationType,
                                                      user._TlsSecurityOption,
                                                      user.DeviceIdentifier);        //[unique Device Identifier]
            }

            IDisposable retIdis = GetClientLock(strUserName);
            return retIdis;
        }//GetClientLock



        //-------------------------------------------------------------------------------
        public string GetClientLockIdentifier(string pHostName, 
                                              int pHostPort, 
                                              string pUserName, 
                                              string sAnonymousHintData, 
                                              E_AUTHENTIFICATION_TYPE pAuthentificationType, 
                                              E_TLSSecurityOption tlsSecurityOption, 
                                              Guid pDeviceId)
        {
            // Delegates to Client.CreateClientHashKey with the same argument order used by
            // GetActiveClient and GetUser, so a lock identifier and a registry key built from
            // identical inputs are the same string.
            string sRet = Client.CreateClientHashKey(pHostName,
                                                     pHostPort,
                                                     pUserName,
                                                     sAnonymousHintData,
                                                     pAuthentificationType,
                                                     tlsSecurityOption,
                                                     pDeviceId);
            return sRet;
        }//GetClientLockIdentifier



        /// <summary>
        /// Schedules a UserDevice for cleanup and triggers the cleanup timer
        /// </summary>
        /// <param name="userDeviceId"></param>
        public void TriggerDeregisterUserDevice(Guid userDeviceId)
        {
            lock (((ICollection)m_cleanupUserDevices).SyncRoot)
            {
                // A device id that is already scheduled is not added twice, so repeated triggers
                // for one device leave a single entry.
                if (!m_cleanupUserDevices.Contains(userDeviceId))
                {
                    m_cleanupUserDevices.Add(userDeviceId);
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("CleanupUserDevices added [{0}]", userDeviceId.ToString());
                    }
                }
            }

            if (m_LogOffTimer != null)
            {
                // Reschedules the timer to fire after 1234 ms and then every 31000 ms.
                // LogOffTimerTimerAction turns the timer back into a one-shot as soon as it runs.
                // The else branch runs the pass synchronously on the calling thread.
                m_LogOffTimer.Change(1234, iTimeOutCheckCyclicIntervall);
            }
            else
            {
                LogOffTimerTimerAction(this);
            }
        }//TriggerDeregisterUserDevice



        private void LogOffTimerTimerAction(object stateInfo)
        {
            // Stops the timer for the duration of the pass. The last step of the pass re-arms it,
            // so the interval is measured from the end of one pass to the start of the next.
            m_LogOffTimer.Change(Timeout.Infinite, Timeout.Infinite);
            List<Client> clientDisposeList = new List<Client>();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("LogOffTimerTimerAction START");
            }

            //---------------------------------------------------------------------------
            //Check if clients need to be destroyed
            // Clients that are out of lifetime will be removed and disposed
            //---------------------------------------------------------------------------
            //***** SyncBlock start - ActiveClients *****
            lock (((ICollection)m_ActiveClients).SyncRoot)
            {
                // Keys are collected first and removed after the loop, because a Dictionary cannot
                // be modified while it is being enumerated.
                List<string> deleteItemKeysInSync = new List<string>();

                foreach (KeyValuePair<string, Client> kvp in m_ActiveClients)
                {
                    Client client = kvp.Value;
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("CheckObjectDestroy/Client [{0}]", kvp.Key);
                    }

                    // CheckObjectDestroy alone decides whether a client leaves the registry. Every
                    // other client stays, whatever its connection state.
                    if (client.CheckObjectDestroy())
                    {
                        deleteItemKeysInSync.Add(kvp.Key);
                        // The client object goes into a separate list so it can be disposed after
                        // the registry lock is released. Threads waiting on the registry therefore
                        // do not wait for the disposal work.
                        clientDisposeList.Add(client);
                        if(m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug("Client added to disposing list {0}", client.ToLogString());
                        }
                    }//if
                }//foreach

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CheckObjectDestroy/Client finished for {0} clients", m_ActiveClients.Count);
                }

                //remove clients
                foreach (string sKeyToDelete in deleteItemKeysInSync)
                {
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("RemoveItem/Client [{0}]", sKeyToDelete);
                    }
                    // Removal happens inside the same lock as the check, so a lookup cannot return
                    // a client that has already been selected for disposal.
                    m_ActiveClients.Remove(sKeyToDelete);
                }//foreach

            }
            //***** SyncBlock end - ActiveClients *****

            //---------------------------------------------------------------------------
            foreach (Client client in clientDisposeList)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("Client will be disposed {0}", client.ToLogString());
                }
                // Runs outside the lock. By now the client is no longer in m_ActiveClients, so
                // TryGetClient cannot hand it out while it is being disposed.
                client.Dispose();
            }//foreach

            // Re-arms the timer as a one-shot that fires 31000 ms after this pass ends, replacing
            // any schedule set earlier by Change(1234, ...).
            m_LogOffTimer.Change(iTimeOutCheckCyclicIntervall, Timeout.Infinite);
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("LogOffTimerTimerAction END");
            }
        }//LogOffTimerTimerAction



        /// <summary>
        /// Looks up an already registered client for the user's login data and attaches the user to
        /// it, and it never connects or creates a client. It returns false with error4User set and
        /// a null client in four cases: the login data is incomplete, no client is registered under
        /// the key, the client is DISCON or ERROR, or the password check fails.
        /// </summary>
        internal bool GetActiveClient(User user, out Client client, out ErrorInfo error4User)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetActiveClient START for {0}", user.ToLogString());
            }

            //---------------------------------------------------------------------------
            client = null;
            // Either a user name or an anonymous hint is enough, and the request is rejected only
            // when both are blank. Example: LoginUserName null with a hint set passes this test,
            // and the key is built with an empty user name.
            if (string.IsNullOrWhiteSpace(user.LoginUserName) && string.IsNullOrWhiteSpace(user.LoginUserAnonymousHintData))
            {
                m_Log.Warn("GetActiveClient Failed: Username or anonymousHint is empty {0}", user.ToLogString());
                error4User = new ErrorInfo((long)E_CODE.UNKNOWN, (long)E_CODE_CONNECT.CONNECTIONFAILED, "The username is empty!", E_ERRORSOURCE.Application);
                return false;
            }
            if (string.IsNullOrWhiteSpace(user.LoginUCServer))
            {
                m_Log.Warn("GetActiveClient Failed: UCServerName is empty {0}", user.ToLogString());
                error4User = new ErrorInfo((long)E_CODE.UNKNOWN, (long)E_CODE_CONNECT.CONNECTIONFAILED, "The hostname is empty!", E_ERRORSOURCE.Application);
                return false;
            }
            bool bRetVal = false;
            error4User = null;

            // User name and server are lowercased before hashing, so "UserA"@"HOST" and
            // "usera"@"host" map to the same key. The anonymous hint is hashed unchanged.
            string sUserName = user.LoginUserName != null ? user.LoginUserName.ToLower() : "";
            string sServerName = user.LoginUCServer.ToLower();

            //---------------------------------------------------------------------------
            //Get the HashKey to this client
            string sHashKey = Client.CreateClientHashKey(sServerName,
                                                         user._UCServerPort,
                                                         sUserName, 
                                                         user.LoginUserAnonymousHintData,
                                                         user._eAuthentificationType,
                                                         user._TlsSecurityOption, 
                                                         user.DeviceIdentifier);

            //Try to get an active client to this key
            client = null;
            // TryGetClient also refreshes the found client's lifetime through
            // UpdateClientLifeTime(30), so even a lookup that is rejected later in this method has
            // already extended the lifetime.
            if (!TryGetClient(sHashKey, out client))  //user  is not in the system
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetActiveClient Failed: Client not in list {0}", user.ToLogString());
                }
                // The message carries the lowercased user name and the raw hint, so it can be
                // matched against the key inputs.
                error4User = new ErrorInfo((long)E_CODE.ERROR, 
                                           (long)E_CODE.ERROR, 
                                           "Client for User [" + sUserName + "] hint [" + user.LoginUserAnonymousHintData + "] not in list!",
                                           E_ERRORSOURCE.Application);
                client = null;
                
                return false;
            }//if

            string sHashValue = client.GetClientHashKey();
            E_STATUSTYP LoginState = client.eConnectionStatus;
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetActiveClient [Hash={0}] [ConnState={1}] {2}",
                                                sHashValue,
                                                LoginState,
                                                user.ToLogString());
            }

            // A client in DISCON or ERROR is reported as unusable instead of being reconnected
            // here. Connecting happens only on the CreateNewClient and CreateNewAnonymousClient
            // paths.
            if (LoginState == E_STATUSTYP.DISCON || LoginState == E_STATUSTYP.ERROR)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetActiveClient Client object found - but state is [{0}] [Hash={1}] {2}",
                                                LoginState,
                                                sHashValue,
                                                user.ToLogString());
                }
                error4User = new ErrorInfo((long)E_CODE.ERROR, (long)E_CODE.ERROR, "Client has wrong state", E_ERRORSOURCE.Application);
                client = null;
                
                return false;
            }//if

            // Windows and anonymous logins skip the password comparison. Every other
            // authentication type must pass client.VerifyPassword with the password the user sent.
            if(user._eAuthentificationType != E_AUTHENTIFICATION_TYPE.WINUSER
                && user._eAuthentificationType != E_AUTHENTIFICATION_TYPE.ANONYMOUS)
            {
                if (!client.VerifyPassword(user.LoginUserPassword))
                {
                    error4User = new ErrorInfo((long)E_CODE.UNKNOWN,
                                               (long)E_CODE_CONNECT.INVALIDLOGIN,
                                               "Invalid password",
                                               E_ERRORSOURCE.Application);
                    m_Log.Error("GetActiveClient Failed: invalid password [Hash={0}] {1}",
                                                sHashValue,
                                                user.ToLogString());
                    // Clearing the out parameter makes a failed verification look like any other
                    // failure to the caller, even though the client itself stays registered.
                    client = null;
                    return false;
                }
                else
                {
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("GetActiveClient VerifyPassword OK [Hash={0}] {1}",
                                                        sHashValue,
                                                        user.ToLogString());
                    }
                }
            }//End_if(user.eAuthentificationType != E_AUTHENTIFICATION_TYPE.WINUSER)


            // The user is attached only after every check has passed, so a rejected request does
            // not call RegisterUser on the client.
            client.RegisterUser(user);
            bRetVal = true;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetActiveClient succeeded [Hash={0}] {1} {2}",
                                            sHashValue,
                                            client.ToLogString(), 
                                            user.ToLogString());
            }

            return bRetVal;
        }//GetActiveClient



        /// <summary>
        /// Builds, connects and logs in a new client for a named user, verifies the password,
        /// attaches the user and registers the client under its hash key. On a failure after
        /// construction the client is disconnected before the null out client is returned, and
        /// error4User holds the error of the failing step.
        /// </summary>
        internal bool CreateNewClient(User user, out Client client, out ErrorInfo error4User)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("CreateNewClient START for {0}", user.ToLogString());
            }

            //---------------------------------------------------------------------------
            client = null;
            // Unlike GetActiveClient, a user name is required here, and an anonymous hint is not
            // accepted in its place.
            if (string.IsNullOrWhiteSpace(user.LoginUserName))
            {
                m_Log.Warn("CreateNewClient Failed: Username is empty {0}", user.ToLogString());
                error4User = new ErrorInfo((long)E_CODE.UNKNOWN, (long)E_CODE_CONNECT.CONNECTIONFAILED, "The username is empty!", E_ERRORSOURCE.Application);
                return false;
            }
            if (string.IsNullOrWhiteSpace(user.LoginUCServer))
            {
                m_Log.Warn("CreateNewClient Failed: UCServerName is empty {0}", user.ToLogString());
                error4User = new ErrorInfo((long)E_CODE.UNKNOWN, (long)E_CODE_CONNECT.CONNECTIONFAILED, "The hostname is empty!", E_ERRORSOURCE.Application);
                return false;
            }
            bool bRetVal = false;
            error4User = null;


            // Lowercased in the same way as in GetActiveClient and GetUser before they build their
            // lookup key.
            string sUserName = user.LoginUserName.ToLower();
            string sServerName = user.LoginUCServer.ToLower();

            // The hint given to the client is always empty here, whatever hint the user carries.
            client = new Client(sUserName,
                                user.LoginUserPassword, //not verified, yet
                                "",                     //AnonymousHintData only needed by _E_AUTHENTIFICATION_TYPE.ANONYMOUS
                                sServerName,            // [hostname] or [ip-Adresse]
                                user._UCServerPort,
                                user._eAuthentificationType,
                                user._TlsSecurityOption,
                                user.DeviceIdentifier,  //[unique Device Identifier]
                                user.DeviceName);       //[user devive name]
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("CreateNewClient/eConnectionStatus={0} {1}",
                                             client.eConnectionStatus.ToString(),
                                             client.ToLogString());
            }
            //---------------------------------------------------------------------------
            if (!ConnectAndLoginClient(client, user.ClientAppId, user._bServer2Server, out error4User))
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CreateNewClient/ConnectAndLoginClient failed {0} {1} ", 
                                                    error4User.GetError4Log(),
                                                    client.ToLogString());
                }
                // The client was never registered, so this disconnect is the only cleanup it
                // receives before the reference is dropped.
                client.Disconnect();
                client = null;
                return false;
            }


            // Only Windows logins skip this check. Unlike GetActiveClient, ANONYMOUS is checked
            // here as well.
            if (user._eAuthentificationType != E_AUTHENTIFICATION_TYPE.WINUSER)
            {// validate user and password
                if (!client.VerifyPassword(user.LoginUserPassword))
                {
                    error4User = new ErrorInfo((long)E_CODE.UNKNOWN, (long)E_CODE_CONNECT.INVALIDLOGIN, "Invalid password", E_ERRORSOURCE.Application);
                    m_Log.Error("CreateNewClient Failed: invalid password {0} {1}", 
                                                user.ToLogString(), 
                                                client.ToLogString());
                    // On a password mismatch the client is disconnected before it is dropped, because
                    // ConnectAndLoginClient left it connected and logged in.
                    client.Disconnect();
                    client = null;
                    return false;
                }
                else
                {
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("CreateNewClient VerifyPassword OK {0} {1}",
                                                        user.ToLogString(),
                                                        client.ToLogString());
                    }
                }
            }//End_if(user.eAuthentificationType != E_AUTHENTIFICATION_TYPE.WINUSER)


            // The key is read from the client rather than rebuilt from the user, so it reflects
            // the values the client was constructed with, including the lowercased names and the
            // empty hint.
            string sHashValue = client.GetClientHashKey();
            client.RegisterUser(user);
            // Registration comes last, after login, password check and RegisterUser, so a client
            // becomes visible to lookups only when it is fully set up.
            RegisterClient(sHashValue, client);
            bRetVal = true;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("CreateNewClient succeeded [Hash={0}] {1} {2}", 
                                                sHashValue,
                                                client.ToLogString(), 
                                                user.ToLogString());
            }

            return bRetVal;
        }//CreateNewClient



        /// <summary>
        /// Connects an anonymous client step by step: transport, negotiation with the hint, TLS
        /// check, copying the client's credentials back into the user, client authentication,
        /// keep-alive and login. Each step runs only if all the earlier ones succeeded. A failure
        /// disconnects the client and returns false with a null client, and the client is
        /// registered only after Login succeeds.
        /// </summary>
        internal bool CreateNewAnonymousClient(User user, out Client client, out ErrorInfo error4User)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("CreateNewAnonymousClient START for {0}", user.ToLogString());
            }

            //---------------------------------------------------------------------------
            client = null;
            // Here the hint is required and the user name is optional, which is the reverse of
            // CreateNewClient.
            if (string.IsNullOrWhiteSpace(user.LoginUserAnonymousHintData))
            {
                m_Log.Warn("CreateNewAnonymousClient Failed: AnonymousHintData is empty {0}", user.ToLogString());
                error4User = new ErrorInfo((long)E_CODE.UNKNOWN, (long)E_CODE_CONNECT.CONNECTIONFAILED, "The AnonymousHintData is empty!", E_ERRORSOURCE.Application);
                return false;
            }
            if (string.IsNullOrWhiteSpace(user.LoginUCServer))
            {
                m_Log.Warn("CreateNewAnonymousClient Failed: UCServerName is empty {0}", user.ToLogString());
                error4User = new ErrorInfo((long)E_CODE.UNKNOWN, (long)E_CODE_CONNECT.CONNECTIONFAILED, "The hostname is empty!", E_ERRORSOURCE.Application);
                return false;
            }
            
            // Only the server name is lowercased, and the user name and the hint go into the
            // client unchanged.
            string sServerName = user.LoginUCServer.ToLower();

            bool bRetVal = false;
            error4User = null;

            client = new Client(user.LoginUserName,
                                user.LoginUserPassword,
                                user.LoginUserAnonymousHintData,//AnonymousHintData needed by _E_AUTHENTIFICATION_TYPE.ANONYMOUS
                                sServerName,            // [hostname] or [ip-Adresse]
                                user._UCServerPort,
                                user._eAuthentificationType,
                                user._TlsSecurityOption,
                                user.DeviceIdentifier,  //[unique Device Identifier]
                                user.DeviceName);       //[user devive name]

            //---------------------------------------------------------------------------
            if (!client.SrvConnectTransportLayer(out error4User))
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CreateNewAnonymousClient/SrvConnectTransportLayer failed {0} {1} ", 
                                                    error4User.GetError4Log(),
                                                    client.ToLogString());
                }
                // Every failure path in this method disconnects and drops the client in this same
                // way. Nothing is registered until the end, so no failure leaves an entry in
                // m_ActiveClients.
                client.Disconnect();
                client = null;
                
                return false;
            }

            //---------------------------------------------------------------------------
            //deviceDescriptionIdList is the list of deviceDescription-Ids, which MAYBE are supported by the server. 
            //On NegotiationFinished the deviceDescriptionId may be set in the Services (Event-,CommandHandler, CommunicationObjects)
            if (!client.SrvConnectNegotiate(user._bServer2Server, true, user.LoginUserAnonymousHintData, out error4User))
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CreateNewAnonymousClient/SrvConnectNegotiate failed {0} {1} ", 
                                                    error4User.GetError4Log(),
                                                    client.ToLogString());
                }
                client.Disconnect();
                client = null;
                return false;
            }

            //---------------------------------------------------------------------------
            if (!client.SrvConnectCheckTLS(out error4User))
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CreateNewAnonymousClient/SrvConnectCheckTLS failed {0} {1} ", 
                                                    error4User.GetError4Log(),
                                                    client.ToLogString());
                }
                client.Disconnect();
                client = null;
                return false;
            }

            //---------------------------------------------------------------------------
            user.LoginUserName = client.sUserName;
            // Together with the user name above, these assignments replace what the caller sent
            // with the user name, password and authentication type the client holds after
            // negotiation. The user registered below therefore matches the client.
            user.LoginUserPassword = client.sPassword;
            user._eAuthentificationType = client.AuthType;
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("CreateNewAnonymousClient Verify OK {0} {1}",
                                                user.ToLogString(),
                                                client.ToLogString());
            }

            //---------------------------------------------------------------------------
            if (!client.SrvConnectSetClientAuthentication(user.ClientAppId, out error4User))
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CreateNewAnonymousClient/SrvConnectTransportLayer failed {0} {1} ",
                                                    error4User.GetError4Log(),
                                                    client.ToLogString());
                }
                client.Disconnect();
                client = null;
                return false;
            }

             //---------------------------------------------------------------------------
            if (!client.SrvConnectSessionKeepAlive())
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CreateNewAnonymousClient/SrvConnectSessionKeepAlive failed {0} ",
                                                    client.ToLogString());
                }
                client.Disconnect();
                client = null;
                return false;
            }

            //---------------------------------------------------------------------------
            if (!client.Login(out error4User))
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CreateNewAnonymousClient/Login failed {0} {1} ",
                                                    error4User.GetError4Log(),
                                                    client.ToLogString());
                }
                client.Disconnect();
                client = null;
                return false;
            }


            // As in CreateNewClient, the key comes from the client itself, and RegisterClient
            // replaces any client already stored under it.
            string sHashValue = client.GetClientHashKey();
            client.RegisterUser(user);
            RegisterClient(sHashValue, client);
            bRetVal = true;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("CreateNewClient succeeded [Hash={0}] {1} {2}",
                                                sHashValue,
                                                client.ToLogString(),
                                                user.ToLogString());
            }

            return bRetVal;
        }//CreateNewAnonymousClient



        /// <summary>
        /// Gets an existing user of an already connected client.
        /// </summary>
        /// <param name="userIdentifier"></param>
        /// <param name="deviceID"></param>
        /// <param name="sUserName"></param>
        /// <param name="sPassword"></param>
        /// <param name="sAnonymousHintData"></param>
        /// <param name="sServerName"></param>
        /// <param name="iPort"></param>
        /// <param name="authentificationType"></param>
        /// <param name="tlsSecurityOption"></param>
        /// <param name="user"></param>
        /// <param name="lError"></param>
        /// <returns></returns>
        public bool GetUser(string userIdentifier,
                            Guid deviceID,
                            string sUserName,
                            string sPassword,
                            string sAnonymousHintData,
                            string sServerName,
                            int iPort,
                            E_AUTHENTIFICATION_TYPE authentificationType,
                            E_TLSSecurityOption tlsSecurityOption,
                            out User user,
                            out long lError)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetUser START for [U={0}] [D={1}]", userIdentifier, deviceID);
            }

            // Finds a user that is already attached to a registered client, and it never creates
            // clients or users. lError is INVALIDPARAMETER on every false return before the
            // credential check. From that check on, it holds whatever VerifyCredentials set, on
            // failure and on success alike.
            user = null;
            //Validierung, nach der man keine Session bzw. User erhält.
            if (   (string.IsNullOrWhiteSpace(sUserName) && string.IsNullOrWhiteSpace(sAnonymousHintData))
                || string.IsNullOrWhiteSpace(sServerName))
            {
                lError = (long)E_CODE.INVALIDPARAMETER;
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("Username or Servername is empty - return null [{0}/{1}]",
                                            sUserName,
                                            sServerName);
                }

                return false;
            }

            bool bRetVal = false;
            lError = (long)E_CODE.INVALIDPARAMETER;

            // User name and server are lowercased to build the same key as GetActiveClient. A
            // blank user name, as in the anonymous case, is left as it is.
            if (!string.IsNullOrWhiteSpace(sUserName))
            {
                sUserName = sUserName.ToLower();
            }

            if (!string.IsNullOrWhiteSpace(sServerName))
            {
                sServerName = sServerName.ToLower();
            }

            string sHashKey = Client.CreateClientHashKey(sServerName,
                                                            iPort,
                                                            sUserName, 
                                                            sAnonymousHintData,
                                                            authentificationType,
                                                            tlsSecurityOption,
                                                            deviceID);

            //Try to get an active client to this key
            Client client = null;
            // Like GetActiveClient, the lookup refreshes the client's lifetime as a side effect,
            // even when the user is not found afterwards.
            if (!TryGetClient(sHashKey, out client))  //user  is not in the system
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetUser Failed: Client not in list [UI={0}] [U={1}] [D={2}]",
                                                                    userIdentifier,
                                                                    sUserName,
                                                                    deviceID);

                }
                return false;
            }//if

            if (client == null)
            {
                m_Log.Error("GetUser Failed: Client object is null [UI={0}] [U={1}] [D={2}]",
                                                                userIdentifier,
                                                                sUserName,
                                                                deviceID);
                return false;
            }

            E_STATUSTYP LoginState = client.eConnectionStatus;
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetUser [UI={0}] [ConnState={1}] [U={2}] [D={3}]",
                                                userIdentifier,
                                                LoginState,
                                                sUserName,
                                                deviceID);
            }

            // A disconnected or failed client is logged as a warning and not reconnected.
            if (LoginState == E_STATUSTYP.DISCON || LoginState == E_STATUSTYP.ERROR)
            {
                m_Log.Warn("GetUser Client object found - but state is [{0}] [UI={1}] [U={2}] [D={3}]",
                                                LoginState,
                                                userIdentifier,
                                                sUserName,
                                                deviceID);
                return false;
            }

            // Unlike GetActiveClient, which checks only the password and skips Windows and
            // anonymous logins, this check receives user name, password, server, port and
            // authentication type for every login type.
            if (!client.VerifyCredentials(sUserName, sPassword, sServerName, iPort, authentificationType, out lError))
            {
                m_Log.Error("GetUser VerifyCredentials failed [UI={0}] [U={1}] [D={2}]",
                                                userIdentifier,
                                                sUserName,
                                                deviceID);
                return false;
            }

            User tmpUser = null;
            // The user identifier must already be attached to this client. A missing user returns
            // false with lError as set by VerifyCredentials.
            if (!client.TryGetUser(userIdentifier, true, out tmpUser))
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetUser Failed: Client found, but user in list [UI={0}] [U={1}] [D={2}]",
                                                                    userIdentifier,
                                                                    sUserName,
                                                                    deviceID);

                }
                bRetVal = false;
                return bRetVal;
            }//if(!client.TryGetUser(userIdentifier, true, out tmpUser))

            user = tmpUser;
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetUser found user {0} {1}",
                                            user.ToLogString(), 
                                            client.ToLogString());
            }
            bRetVal = true;

            return bRetVal;
        }//GetUser



        /// <summary>
        /// Connects only a client in DISCON, then logs in when the client reports CONOK. Example: a
        /// client already in CONOK skips Connect and tries Login, and if Login fails it stays
        /// connected while false is returned. In any other state, or when Connect succeeds but the
        /// state is not CONOK, no login is attempted and true is returned.
        /// </summary>
        internal bool ConnectAndLoginClient(Client client, 
                                            E_CLIENTAPPID clientAppId,
                                            bool bServer2Server,
                                            out ErrorInfo error4User)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("*** ConnectAndLoginClient [{0}] [{1}]", client.ID, client.sUserName);
            }

            error4User = null;
            bool bRetVal = true;
            // Records whether this call opened the connection, so a failed login tears down only a
            // connection made here.
            bool bDisconnect = false;

            //---------------------------------------------------------------------------
            if (client.eConnectionStatus == E_STATUSTYP.DISCON)
            {
                // When Connect fails, bRetVal becomes false and the login block below is skipped,
                // leaving error4User as Connect set it.
                bRetVal = client.Connect(clientAppId, bServer2Server, out error4User);
                bDisconnect = true;
            }

            //---------------------------------------------------------------------------
            if (bRetVal && client.eConnectionStatus == E_STATUSTYP.CONOK)
            {
                if (!client.Login(out error4User))
                {
                    if (bDisconnect)
                    {
                        // The connection is closed only if this call opened it. A connection that
                        // existed before the call is left to its owner.
                        client.Disconnect();
                    }
                    bRetVal = false;
                }// End if(!Client.Login())
            }//End_if (bRetVal && LoginState == E_STATUSTYP.CONOK )

            return bRetVal;
        }//ConnectAndLoginClient



        //-------------------------------------------------------------------------------
        internal void LogoffClientsForced()
        {
            // Ends eventing for every registered client that has an event session and sets each
            // client's lifetime to 1 through UpdateClientLifeTime. It then moves the next cleanup
            // pass forward to 1234 ms. Clients are not removed here: removal and disposal happen
            // in LogOffTimerTimerAction, according to CheckObjectDestroy.
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("CleanupClientsEventingAndForceLogoff");
            }

            //---------------------------------------------------------------------------
            //***** SyncBlock start - ActiveClients *****
            lock (((ICollection)m_ActiveClients).SyncRoot)
            {
                foreach (KeyValuePair<string, Client> kvp in m_ActiveClients)
                {
                    Client client = kvp.Value;
                    
                    // Only event stores that report a session are disposed, but the lifetime
                    // update below applies to every client.
                    if (client._ClientEventStore.GetHasEventSession())
                    {
                        client._ClientEventStore.Dispose();
                    }
                    //Update after dispose cleanup
                    client.UpdateClientLifeTime(1);
                }//foreach
            }
            //***** SyncBlock end - ActiveClients *****
            if (m_LogOffTimer != null)
            {
                // The timer is rescheduled after the registry lock is released, because the pass
                // takes that same lock. The else branch runs the pass directly.
                m_LogOffTimer.Change(1234, iTimeOutCheckCyclicIntervall);
            }
            else
            {
                LogOffTimerTimerAction(this);
            }
        }//LogoffClientsForced



        /// <summary>
        /// Stores a client under a key, replacing any client already there, and returns false only
        /// for a null client. A replaced client is dropped from the dictionary without being
        /// disconnected or disposed in this method.
        /// </summary>
        private bool RegisterClient(string sKey, Client client)
        {
            if (client == null)
            {
                return false;
            }

            bool bRetVal = false;
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("RegisterClient {0}", client.ToLogString());
            }
            //***** SyncBlock start - ActiveClients *****
            lock (((ICollection)m_ActiveClients).SyncRoot)
            {
                // Removing first keeps Add from throwing on a duplicate key. Both steps run in one
                // lock, so no lookup sees the key missing in between.
                if (m_ActiveClients.ContainsKey(sKey))
                {
                    m_ActiveClients.Remove(sKey);
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("ActiveClients removed [{0}]", sKey);
                    }
                }

                m_ActiveClients.Add(sKey, client);
                bRetVal = m_ActiveClients.ContainsKey(sKey);

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("Client {0}/{1} added to internal list: {2}", sKey, bRetVal, client.ToLogString());
                }
            }
            //***** SyncBlock end - ActiveClients *****

            if (bRetVal)
            {
                // The lifetime is refreshed outside the registry lock, as TryGetClient does, so a
                // newly registered client starts with the same lifetime a lookup would give it.
                client.UpdateClientLifeTime(30);
            }

            return bRetVal;
        }//RegisterClient



        /// <summary>
        /// Try to get an client from the internal list
        /// </summary>
        /// <param name="pClientHashValue"></param>
        /// <param name="client"></param>
        /// <returns></returns>
        private bool TryGetClient(string pClientHashValue, out Client client)
        {
            bool bRetVal = false;
            client = null;

            if (m_Log.IsTraceEnabled)
            {
                m_Log.Trace("TryGetClient [Hash={0}]", pClientHashValue);
            }

            //---------------------------------------------------------------------------
            //***** SyncBlock start - ActiveClients *****
            lock (((ICollection)m_ActiveClients).SyncRoot)
            {
                // ContainsKey and the indexer run under one lock, so the entry cannot be removed
                // between the two calls by the cleanup pass or RegisterClient.
                if (m_ActiveClients.ContainsKey(pClientHashValue))
                {
                    client = m_ActiveClients[pClientHashValue];
                }
            }
            //***** SyncBlock end - ActiveClients *****
            

            //---------------------------------------------------------------------------
            if (client != null)
            {
                // Every successful lookup refreshes the client's lifetime. This is the path
                // through which GetActiveClient and GetUser affect the cleanup pass.
                client.UpdateClientLifeTime(30);
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("TryGetClient [Hash={0}] found {1} ",
                                                    pClientHashValue,
                                                    client.ToLogString());
                }
                bRetVal = true;
            }
            else
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("TryGetClient [Hash={0}] found no client!", pClientHashValue);
                }
                bRetVal = false;
            }
            return bRetVal;
        }//TryGetClient



        //-------------------------------------------------------------------------------
        internal DataSet GetClients4Analyse()
        {
            // Builds a diagnostic snapshot of three tables: Clients gets one row per registered
            // client, and Users and SearchIDs are filled by each client through GetUsers4Analyse.
            // Any exception is logged at debug level and the DataSet built so far is returned, so
            // callers can receive partially filled tables.
            DataSet analyseDataSet = new DataSet("ConnectorAnalyse");

            try
            {
                //---------------------------------------------------------------------------  
                DataTable analyseTable = analyseDataSet.Tables.Add("Clients");
                analyseTable.Columns.Add("ClientId", typeof(String));
                analyseTable.Columns.Add("ClientHashKey", typeof(String));
                analyseTable.Columns.Add("TlsSecurityOption", typeof(String));
                analyseTable.Columns.Add("Status", typeof(String));
                analyseTable.Columns.Add("minLifeTime", typeof(String));
                analyseTable.Columns.Add("UserName", typeof(String));
                analyseTable.Columns.Add("SIP", typeof(String));
                analyseTable.Columns.Add("UCServer", typeof(String));
                analyseTable.Columns.Add("Connection", typeof(String));
                analyseTable.Columns.Add("UserDevice", typeof(String));
                analyseTable.Columns.Add("UserDeviceName", typeof(String));

                //---------------------------------------------------------------------------  
                DataTable analyseUsers = analyseDataSet.Tables.Add("Users");
                analyseUsers.Columns.Add("ClientId", typeof(String));
                analyseUsers.Columns.Add("UserId", typeof(String));
                analyseUsers.Columns.Add("UserName", typeof(String));
                analyseUsers.Columns.Add("ContactState", typeof(String));
                analyseUsers.Columns.Add("OpenContacts", typeof(Int32));
                analyseUsers.Columns.Add("AutoLogoffTime", typeof(String));
                analyseUsers.Columns.Add("LastUsed", typeof(String));
                analyseUsers.Columns.Add("InUse", typeof(String));

                //---------------------------------------------------------------------------  
                DataTable analyseSearchRefreshTable = analyseDataSet.Tables.Add("SearchIDs");
                analyseSearchRefreshTable.Columns.Add("UserId", typeof(String));
                analyseSearchRefreshTable.Columns.Add("UserName", typeof(String));
                analyseSearchRefreshTable.Columns.Add("SearchID", typeof(Int64));
                analyseSearchRefreshTable.Columns.Add("SearchGuid", typeof(Guid));

                {
                    foreach (Client client in m_ActiveClients.Values)
                    {
                        // The display title falls back in steps. It starts as the client's user
                        // name, becomes the contact id when a contact exists, and becomes the
                        // remote contact's display name when that exists too.
                        string userTitel = client.sUserName;
                        if(client._MyContactController != null
                            && client._MyContactController._Contact != null)
                        {
                            userTitel = client._MyContactController._Contact.sContactId;
                            if (client._MyContactController._Contact.remoteContact != null)
                            {
                                userTitel = client._MyContactController._Contact.remoteContact.sDisplayName;
                            }
                                
                        }

                        // The Connection column stacks three lines separated by
                        // Environment.NewLine: the connection id, the creation time and the time
                        // of the last sent command, both times in yyyy/MM/ddTHH:mm:ss format.
                        string sLastUse = string.Format("{0}{3}[Created={1}]{3}(LastCmd={2})", client._Connection.GetConnectionId(),
                                                                                                client.ServerConnectionEstablishedTimestamp.ToString("yyyy/MM/ddTHH:mm:ss"),
                                                                                                client._Connection._dtLastCommandSend.ToString("yyyy/MM/ddTHH:mm:ss"),
                                                                                                Environment.NewLine);
                        string sClientAppId = String.Format("[AppId={0}] {1}", client.ClientAppId.ToString(), client._userDeviceID);
                        // Values follow the column order defined above. minLifeTime shows
                        // m_dtObjectDestroy, and the UserDevice column receives the app id text
                        // built just before.
                        analyseTable.Rows.Add(new object[] {
                                        client.ID.ToString(),
                                        client.GetClientHashKey(),
                                        client.TlsSecurityOption.ToString(),
                                        client.eConnectionStatus.ToString(),
                                        client.m_dtObjectDestroy.ToString("yyyy/MM/ddTHH:mm:ss"),
                                        userTitel,
                                        client._sContactId,
                                        String.Format("{0}:{1}", client.sHostname, client.iPortnumber),
                                        sLastUse,sClientAppId,
                                        client._userDeviceName});
                        // Passing client.ID lets the Users and SearchIDs rows refer back to this
                        // client's row through the ClientId column.
                        client.GetUsers4Analyse(client.ID, analyseUsers, analyseSearchRefreshTable);

                    }//foreach
                }

            }
            catch (Exception ex)
            {
                m_Log.DebugException("in Analyse", ex);
            }

            return analyseDataSet;
        }//GetClients4Analyse



        internal DataSet GetEventStore4Analyse()
        {
            // Collects eventing sessions and recent event-queue use from each registered client's
            // event store into two tables. The inner try logs a failing client and moves on, so
            // the others still contribute. The outer try covers enumeration of the registry
            // itself, and the DataSet is returned in either case.
            DataSet analyseDataSet = new DataSet("ClientEventStore");

            //---------------------------------------------------------------------------  
            DataTable analyseTable = analyseDataSet.Tables.Add("EventingSessions");
            analyseTable.Columns.Add("SessionId", typeof(String));
            analyseTable.Columns.Add("ClientId", typeof(String));
            analyseTable.Columns.Add("CreationTime", typeof(String));
            analyseTable.Columns.Add("LifeTime", typeof(String));
            analyseTable.Columns.Add("CurrentETag", typeof(String));
            analyseTable.Columns.Add("Parameters", typeof(String));

            //---------------------------------------------------------------------------  
            DataTable analyseTableLastUse = analyseDataSet.Tables.Add("LastUse");
            analyseTableLastUse.Columns.Add("TimeStamp", typeof(String));
            analyseTableLastUse.Columns.Add("SessionId", typeof(String));
            analyseTableLastUse.Columns.Add("EventType", typeof(String));
            analyseTableLastUse.Columns.Add("User in Event", typeof(String));
            analyseTableLastUse.Columns.Add("Status", typeof(String));

            try
            {
                {
                    foreach (Client client in m_ActiveClients.Values)
                    {
                        try
                        {
                            // The client id is passed only to the session call, so the
                            // EventingSessions rows carry it and the LastUse call receives no
                            // client id.
                            client._ClientEventStore.GetAnalyseEventSessions(analyseTable, client.ID.ToString());
                            client._ClientEventStore.GetAnalyseEventQueues(analyseTableLastUse);
                        }
                        catch(Exception ex)
                        {
                            m_Log.DebugException("Exception in GetEventStore4Analyse/ClientItem", ex);
                        }
                    }//End_foreach (CCClient client in m_ActiveClients.Values)
                }
            }
            catch (Exception ex)
            {
                m_Log.DebugException("Exception in GetEventStore4Analyse", ex);
            }
            return analyseDataSet;
        }//GetEventStore4Analyse



        /// <summary>
        /// Tears down the singleton. It runs one last cleanup pass when device deregistrations are
        /// pending, empties both registries, stops and disposes the timer, and clears m_Instance so
        /// the next Instance read builds a new manager. Registered clients are removed from the
        /// dictionary here, not disposed.
        /// </summary>
        public void Dispose()
        {
            //Deregister UserDevices
            if (m_cleanupUserDevices != null)
            {
                lock (((ICollection)m_cleanupUserDevices).SyncRoot)
                {
                    if (m_cleanupUserDevices.Count > 0)
                    {
                        // The final pass re-arms the timer when it ends, which is why stopping the
                        // timer comes later in this method.
                        LogOffTimerTimerAction(this);
                    }
                    m_cleanupUserDevices.Clear();
                    m_Log.Debug("CleanupUserDevices cleared");
                    // With the field set to null, the outer null test skips this block on a second
                    // Dispose call.
                    m_cleanupUserDevices = null;
                }
            }

            //Deregister clients
            if(m_ActiveClients != null)
            {
                lock (((ICollection)m_ActiveClients).SyncRoot)
                {
                    // Clear only drops the dictionary's references, so clients not already
                    // disposed by the pass above stay alive as long as others hold them.
                    m_ActiveClients.Clear();
                    m_Log.Debug("ActiveClients cleared");
                }
            }


            lock (_syncroot4Instance)
            {
                // Stopping before disposing ensures that the one-shot armed by the last pass does
                // not fire while the timer is being released.
                m_LogOffTimer.Change(Timeout.Infinite, Timeout.Infinite);
                m_LogOffTimer.Dispose();
                // Done under the same lock as Instance, so a concurrent first-time creation cannot
                // interleave with this reset.
                m_Instance = null;
            }
        }//Dispose
        #endregion

    }//CCClientManager
}//Namespace_UCServerConnector
