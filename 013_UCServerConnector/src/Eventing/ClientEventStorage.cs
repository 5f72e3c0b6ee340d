/*
 * Keeps one client's event sessions keyed by session id, creates, looks up and removes them, and
 * passes each incoming event to every active session. Expiry is two-phase: CheckObjectDestroy
 * moves sessions whose own check reports true out of the active dictionary into a pending
 * dictionary, and DisposeUnusedSessions later disposes those outside any lock. The active
 * dictionary is also the lock object, and a cached flag, refreshed after each change, lets
 * AddEvent and CheckObjectDestroy return early without locking when no session exists. Dispose
 * drains the pending sessions first, then disposes and clears the active ones.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace UCServerConnector.Eventing
{
    /// <summary>
    /// Storages for client event sessions
    /// </summary>
    public class ClientEventStorage : IDisposable
    {
        /// <summary>
        /// Cached result of the last UpdateHasEventSessionFlag call: true while the active
        /// dictionary holds at least one entry. It is read without a lock, so readers see the value
        /// as of the most recent refresh.
        /// </summary>
        private bool m_bHasValidEventSessions = false;

        /// <summary>
        /// Active sessions by id. This dictionary is also the lock object for every access to it
        /// and for the flag refresh.
        /// </summary>
        private volatile Dictionary<Guid, ClientEventSession> m_EventSessions = new Dictionary<Guid, ClientEventSession>();
        /// <summary>
        /// Sessions already taken out of the active dictionary by CheckObjectDestroy but not yet
        /// disposed. It is locked on itself, either alone or while the active lock is held, and
        /// never in the reverse order.
        /// </summary>
        private volatile Dictionary<Guid, ClientEventSession> m_Sessions2Destroy = new Dictionary<Guid, ClientEventSession>();

        /// <summary>
        /// Appended to log lines so entries can be matched to the owning client.
        /// </summary>
        private string m_sClientLogIdentifier = string.Empty;

        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();
		
        /// <summary>
        /// Initializes a new instance of the <see cref="ClientEventStorage"/> class
        /// </summary>
        /// <param name="sClientLogIdentifier">Client identifier for logging</param>
        internal ClientEventStorage(string sClientLogIdentifier)
        {
        	m_sClientLogIdentifier = sClientLogIdentifier;
        }
		
        /// <summary>
        /// Disposes storage object
        /// </summary>
        public void Dispose()
        {
            // Pending sessions are disposed before the active lock is taken. The active sessions
            // are then disposed and cleared, which drops the cached flag to false.
            this.DisposeUnusedSessions();
            lock (this.m_EventSessions)
            {
                foreach (var eventSession in this.m_EventSessions)
                {
                    eventSession.Value.Dispose();
                }
                this.m_EventSessions.Clear();

                this.UpdateHasEventSessionFlag();
            }
        }

        /// <summary>
        /// Sets the flag from the current count. It locks the active dictionary again, which is
        /// harmless when the caller already holds that lock because C# monitors are reentrant.
        /// </summary>
        private void UpdateHasEventSessionFlag()
        {
            lock (this.m_EventSessions)
            {
                if (m_Log.IsDebugEnabled) m_Log.Debug("ClientEventSession [ActiveSessionCount={0}] {1}", m_EventSessions.Count, m_sClientLogIdentifier);
                m_bHasValidEventSessions = (this.m_EventSessions.Count > 0);
            }
        }

        /// <summary>
        /// Get an event session
        /// </summary>
        /// <param name="eventSessionID">Session ID</param>
        /// <param name="iSessionLifeTimeSec">SessionLifeTime in sec</param>
        /// <returns>ClientEventSession object</returns>
        public ClientEventSession GetEventSession(Guid eventSessionID, int iSessionLifeTimeSec = 0)
        {            
            // Returns null for an unknown id. A found session gets UpdateSessionLifeTime with the
            // given seconds (0 by default) before it is returned. The flag is refreshed even
            // though a lookup never changes the count.
            ClientEventSession session = null;

            lock (this.m_EventSessions)
            {
                if (this.m_EventSessions.ContainsKey(eventSessionID))
                {
                    session = this.m_EventSessions[eventSessionID];
                    //update session life time
                    session.UpdateSessionLifeTime(iSessionLifeTimeSec);
                }
                this.UpdateHasEventSessionFlag();
            }

            return session;
        }

        /// <summary>
        /// Creates a new event session.
        /// </summary>
        /// <param name="nDefaultSessionLifeTimeSec">Default sessio life time in sec.</param>
        /// <returns>EventSessionObject</returns>
        public ClientEventSession CreateEventSession(int nDefaultSessionLifeTimeSec)
        {
            ClientEventSession session;
            lock (this.m_EventSessions)
            {
                // The key is the id the new session produces itself. Dictionary.Add throws if that
                // id is already present.
                session = new ClientEventSession(nDefaultSessionLifeTimeSec);
                this.m_EventSessions.Add(session.eventSessionID, session);
                if (m_Log.IsInfoEnabled) m_Log.Info("ClientEventSession created [Session={0}] {1}", session.eventSessionID, m_sClientLogIdentifier);

                this.UpdateHasEventSessionFlag();
            }

            return session;
        }

        /// <summary>
        /// Removes a client event session.
        /// </summary>
        /// <param name="eventSessionID">Session ID.</param>
        /// <returns>true/false</returns>
        public bool RemoveEventSession(Guid eventSessionID)
        {
            // The session is detached under the lock but disposed after the lock is released, so
            // its Dispose does not hold up other storage calls. An unknown id returns false.
            ClientEventSession session = null;
            
            lock (this.m_EventSessions)
            {
                if (this.m_EventSessions.ContainsKey(eventSessionID))
                {
                    session = this.m_EventSessions[eventSessionID];
                    this.m_EventSessions.Remove(eventSessionID);
                    if (m_Log.IsInfoEnabled) m_Log.Info("ClientEventSession removed [Session={0}] {1}", eventSessionID, m_sClientLogIdentifier);
                }

                this.UpdateHasEventSessionFlag();
            }

            if (session != null)
            {
                session.Dispose();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns existence of valid event-sessions
        /// </summary>
        /// <returns>true/false</returns>
        public bool GetHasEventSession()
        {
            return m_bHasValidEventSessions;
        }

        /// <summary>
        /// Checks if object can be destroyed.
        /// Also checks all sub-storages.
        /// </summary>
        /// <returns>bool : object can be destroyed</returns>
        internal bool CheckObjectDestroy()
        {
            // With no active sessions, the storage reports itself destroyable without taking a
            // lock.
            if (GetHasEventSession() == false) return true;

            lock (this.m_EventSessions)
            {
                //List of sessions to kill
                List<Guid> sessionsToKill = new List<Guid>();
                //Collect sessions for destroy in global list
                foreach (var eventSession in this.m_EventSessions)
                {
                    if (m_Log.IsDebugEnabled) m_Log.Debug("CheckObjectDestroy/EventSession [{0}]", eventSession.Key);
                    // Ids are collected here and removed after the loop, because a Dictionary
                    // cannot be modified while it is being enumerated.
                    if (eventSession.Value.CheckObjectDestroy())
                    {
                        sessionsToKill.Add(eventSession.Key);
                        
                        lock (this.m_Sessions2Destroy)
                        {
                            // The guard stops Add from throwing when the same id is still pending
                            // from an earlier pass that DisposeUnusedSessions has not drained yet.
                            if (!m_Sessions2Destroy.ContainsKey(eventSession.Key))
                            {
                                m_Sessions2Destroy.Add(eventSession.Key, eventSession.Value);
                            }
                        }
                        if (m_Log.IsDebugEnabled) m_Log.Debug("ClientEventSession [Session={0}] added to disposing list {1}", eventSession.Key.ToString(), m_sClientLogIdentifier);
                    }
                }
                if (m_Log.IsDebugEnabled) m_Log.Debug("CheckObjectDestroy/EventSession finished for {0} sessions", this.m_EventSessions.Count);

                //Destroy sessions in list
                foreach (Guid sessionID in sessionsToKill)
                {
                    if (m_Log.IsDebugEnabled) m_Log.Debug("Remove/EventSession [{0}]", sessionID);
                    this.m_EventSessions.Remove(sessionID);
                }

                // After the removals the flag reflects what is left. For example, if 2 of 3
                // sessions expire, 1 remains, the flag stays true and the method returns false.
                this.UpdateHasEventSessionFlag();
            }

            //if List of Sessions is empty, so this object can be destroyed
            if (GetHasEventSession() == false) return true;

            return false;
        }

        /// <summary>
        /// Disposes sessions added to dispose list
        /// </summary>
        internal void DisposeUnusedSessions()
        {
            // The pending sessions are copied out and the pending dictionary is cleared under its
            // lock, then disposed after the lock is released. Each queued session is therefore
            // disposed once, and new entries can be queued during disposal.
            List<ClientEventSession> sessionsListToDisp = new List<ClientEventSession>();
            //Get list of sessions to kill
            lock (this.m_Sessions2Destroy)
            {
                foreach (var eventSession in this.m_Sessions2Destroy)
                {
                    sessionsListToDisp.Add(eventSession.Value);
                    if (m_Log.IsDebugEnabled) m_Log.Debug("ClientEventSession [Session={0}] will be destroyed {1}", eventSession.Key.ToString(), m_sClientLogIdentifier);
                }

                this.m_Sessions2Destroy.Clear();
            }

            //Now destroy sessions
            foreach (var session in sessionsListToDisp)
            {
                if (m_Log.IsInfoEnabled) m_Log.Info("ClientEventSession [Session={0}] will be disposed {1}", session.eventSessionID, m_sClientLogIdentifier);
                session.Dispose();
            }
        }

        /// <summary>
        /// Adds an event
        /// </summary>
        /// <param name="eventObject">EventObject</param>
        /// <param name="eventArgument">EventArgument</param>
        /// <param name="type">Type of event</param>
        /// <returns>true/false</returns>
        public bool AddEvent(object eventObject, EventArgs eventArgument, E_UCEVENTSTORE_ARG_TYPE type)
        {
            // With no active session this returns false without locking. Otherwise it returns true
            // whatever each session's AddEvent reports; that per-session result is only logged.
            if (GetHasEventSession() == false) return false;

            bool bRet = false;
            // Ids are snapshotted under the lock and each session is fetched again with
            // TryGetValue. Sessions removed in between are skipped, and no lock is held while a
            // session's AddEvent runs.
            List<Guid> lSessions = new List<Guid>();

            lock (this.m_EventSessions)
            {
				lSessions.AddRange(this.m_EventSessions.Keys);
			}

            foreach (var eSession in lSessions)
            {
                ClientEventSession uSession = null;
                bool bFound;
                lock (this.m_EventSessions)
                {
                    bFound = m_EventSessions.TryGetValue(eSession, out uSession);
                }
                if (bFound)
                {
                    bRet = uSession.AddEvent(eventObject, eventArgument, type);
                    if (m_Log.IsDebugEnabled) m_Log.Debug("AddEvent [Session={0}] [Arg={1}] [Type={2}] [Added={3}] {4}", eSession, eventArgument, type, bRet, m_sClientLogIdentifier);
                }
            }

            return true;
        }

        /// <summary>
        /// Get Eventsessions from this storage
        /// </summary>
        /// <param name="dtItems">DataTable to fill</param>
        /// <param name="clientID">ID of Client</param>
        internal void GetAnalyseEventSessions(System.Data.DataTable dtItems, string clientID)
        {
            // Adds one row per active session in the order: id, client id, creation time,
            // lifetime, ETag and event parameters. The table needs six columns in that order. In
            // the format string the T is copied literally between date and time.
            foreach (var item in this.m_EventSessions)
            {
                Guid guidSessionID = item.Key;
                ClientEventSession cSession = item.Value;
                string currEventParameters = cSession.GetCurrentEventParameters();

                dtItems.Rows.Add(
                    guidSessionID,
                    clientID,                    
                    cSession.GetCreationTimestamp().ToString("yyyy/MM/ddTHH:mm:ss"),
                    cSession.GetCurrentSessionLifeTime().ToString("yyyy/MM/ddTHH:mm:ss"),
                    cSession.GetCurrentETag(),
                    currEventParameters);
            }
        }


        /// <summary>
        /// Get event queues of the sessions from this storage
        /// </summary>
        /// <param name="dtLastUse">DataTable to fill</param>
        internal void GetAnalyseEventQueues(System.Data.DataTable dtLastUse)
        {
            foreach (var item in this.m_EventSessions)
            {
                string guidSessionID = item.Key.ToString();
                ClientEventSession cSession = item.Value;
                
                // A null overview is skipped. Otherwise each queued item becomes a row of
                // timestamp, session id, type, contact id and parameters, with the last two empty
                // by default.
                List<UCServerConnector.Eventing.EventStorageItem> itemList = cSession.GetEventQueueOverview();

                if (itemList != null)
                {
                    foreach (var v in itemList)
                    {
                        // Event times come from DateTime.UtcNow when the item is built. They are
                        // printed with four fractional-second digits and a literal Z suffix.
                        string evTS = v.dateEventTime.ToString("yyyy/MM/ddTHH:mm:ss.ffffZ"),
                               evType = v.EventArgType.ToString(),
                               evCID = "",
                               evParams = "";

                        // Only contact-change events fill the contact id, taken from the new
                        // value, and the presence change, written as new->old. For example, new
                        // state 2 and old state 0 give "2->0". The casts throw if the argument or
                        // its values are not the expected types.
                        if (v.EventArgType == E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs)
                        {
                            UCServerConnector.EventingArgs.ContactChangeArgs4Store evArg = (UCServerConnector.EventingArgs.ContactChangeArgs4Store)v.EventArgument;
                            evCID = ((Model.Contact)evArg.newValue).sContactId;
                            evParams = string.Format("{0}->{1}",
                                ((Model.Contact)evArg.newValue).lPresenceState,
                                ((Model.Contact)evArg.oldValue).lPresenceState);
                        }

                        dtLastUse.Rows.Add(evTS, guidSessionID, evType, evCID, evParams);
                        
                    }
                }
            }
        }

    }
}
