/*
 * Keeps one client's event subscription: the event types it wants, a queue of pending events
 * tracked by ETags, an attached listener delegate and an expiry time. AddEvent checks each
 * produced event against the subscribed types, queues the ones that match and calls the listener,
 * and clients read the queue through GetEvents and GetHasEvents using the ETag they last saw.
 * UpdateSessionLifeTime only ever moves the expiry later, and CheckObjectDestroy reports the
 * session as removable only once it has no listener and that expiry has passed. After Dispose sets
 * the stopped flag, most methods return an empty or neutral answer and leave the disposed queue
 * and parameters alone.
 */
using System;
using System.Collections.Generic;
using System.Threading;

using NLog;

namespace UCServerConnector.Eventing
{
    public class ClientEventSession : IDisposable
    {
        /// <summary>
        /// One logger is shared by all sessions. Every call to it sits behind a level check, so
        /// values such as the formatted timestamps are only built when that level is enabled.
        /// </summary>
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        //////////////////////////////////////////////////////////////////////
        public event EventHandler EventsAvailableEvent
        {
            // This is a lock-free add. It reads hd, builds the combined delegate and publishes it
            // with CompareExchange only if hd still holds the value it read. If another thread
            // changed hd in between, CompareExchange returns that newer value and the loop tries
            // again with it, so a concurrent add or remove is never overwritten.
            add
            {
                EventHandler comparand, handler2, handler = this.hd;
                do
                {
                    comparand = handler;
                    handler2 = (EventHandler)Delegate.Combine(comparand, value);
                    handler = Interlocked.CompareExchange<EventHandler>(ref this.hd, handler2, comparand);
                }
                while ((object)handler != (object)comparand);
            }
            // This uses the same retry loop as add, but with Delegate.Remove. Removing a handler
            // that was never added returns the list unchanged, and the loop still finishes.
            remove
            {
                EventHandler comparand, handler2, handler = this.hd;
                do
                {
                    comparand = handler;
                    handler2 = (EventHandler)Delegate.Remove(comparand, value);
                    handler = Interlocked.CompareExchange<EventHandler>(ref this.hd, handler2, comparand);
                }
                while ((object)handler != (object)comparand);
            }
        }

        //////////////////////////////////////////////////////////////////////
        private EventHandler hd;

        /// <summary>
        /// A random id for each instance. It is passed to the queue and the parameters and appears
        /// in every log line.
        /// </summary>
        public readonly Guid eventSessionID = Guid.NewGuid();

        /// <summary>
        /// This is the lifetime used whenever UpdateSessionLifeTime gets 30 seconds or less. The
        /// constructor replaces it only with values of 30 or more.
        /// </summary>
        private int m_nDefaultSessionLifeTimeSec = Common.iDefaultClientEventSessionTimeoutSec;
        /// <summary>
        /// The expiry time starts at now plus the common default. Only UpdateSessionLifeTime moves
        /// it later, and Dispose sets it to the moment of disposal.
        /// </summary>
        private DateTime m_dtObjectDestroy = DateTime.UtcNow.AddSeconds((double)Common.iDefaultClientEventSessionTimeoutSec);
        private DateTime m_dtObjectCreated = DateTime.UtcNow;

        /// <summary>
        /// Both objects are assigned once in the constructor and never replaced afterwards.
        /// </summary>
        private volatile EventQueue m_EventQueue;
        private volatile ClientEventParameters m_EventParameters;

        /// <summary>
        /// Dispose sets this once and nothing clears it. Most methods check it first.
        /// </summary>
        private bool m_bObjectStopped;
        //////////////////////////////////////////////////////////////////////
        internal ClientEventSession(int iDefaultSessionLifeTimeSec)
        {
            m_EventParameters = new ClientEventParameters(this.eventSessionID);
            m_EventQueue = new EventQueue(this.eventSessionID);

            // For example, a value of 20 is ignored and the common default stays in place, while a
            // value of 45 becomes this session's default lifetime.
            if (iDefaultSessionLifeTimeSec >= 30)
            {
                m_nDefaultSessionLifeTimeSec = iDefaultSessionLifeTimeSec;
            }

            if (m_Log.IsInfoEnabled == true)
                m_Log.Info("ClientEventSession created [Session={0}] with [LifeTimeSec={1}]",
                    this.eventSessionID, m_nDefaultSessionLifeTimeSec);

            // This recomputes the expiry from now using the chosen default. The value set by the
            // field initializer stays only if it is already later.
            this.UpdateSessionLifeTime(m_nDefaultSessionLifeTimeSec);
        }

        //////////////////////////////////////////////////////////////////////
        public void Dispose()
        {
            // The flag is set before anything is torn down, so methods that check it from this
            // point on return early instead of using the queue and parameters disposed below.
            this.m_bObjectStopped = true;
            m_EventQueue.Dispose();

            // The listener is called one last time after the flag is set, so a handler that calls
            // back into the session sees it as stopped and GetEvents returns null.
            FireEventsAvailableEvent();

            // All subscribers are dropped only after that last notification. Once the session is
            // stopped, CheckObjectDestroy returns true regardless.
            this.hd = null;

            m_EventParameters.Dispose();

            // Setting the expiry to now makes GetCurrentSessionLifeTime report when the session
            // was disposed.
            m_dtObjectDestroy = DateTime.UtcNow;

            if (m_Log.IsInfoEnabled == true)
                m_Log.Info("ClientEventSession disposed [Session={0}]", this.eventSessionID);
        }

        //////////////////////////////////////////////////////////////////////
        internal bool CheckObjectDestroy()
        {
            // if this object has been disposed, destroy it in any case
            if (GetEventingStopped() == true)
            {
                return true;
            }

            // if there is some subscriber to this objetct, do not proceed
            if (this.hd != null)
            {
                return false;
            }

            // if the [object life time] is [still valid], then leave this object up and running
            if (GetCurrentSessionLifeTime() >= DateTime.UtcNow)
            {
                return false;
            }

            // This is reached only when no listener is attached and the expiry time is already in
            // the past.
            return true;
        }

        //////////////////////////////////////////////////////////////////////
        public void UpdateSessionLifeTime(int iSeconds = 0)
        {
            // A stopped session keeps the expiry time that Dispose gave it.
            if (GetEventingStopped() == true)
            {
                return;
            }

            // Zero, which is the default argument, and any value up to 30 fall back to the session
            // default. For example, UpdateSessionLifeTime(10) on a session with a 120-second
            // default extends the expiry to now plus 120 seconds.
            if (iSeconds <= 30)
            {
                iSeconds = m_nDefaultSessionLifeTimeSec;
            }

            bool bUpdated = false;
            DateTime dtTimeBefore = m_dtObjectDestroy;
            DateTime newDestroyDate = DateTime.UtcNow.AddSeconds(iSeconds);
            // The expiry is never shortened. If the destroy time is now plus 300 seconds and this
            // call computes now plus 120, nothing changes and the debug log shows Updated=False.
            if (m_dtObjectDestroy < newDestroyDate)
            {
                m_dtObjectDestroy = newDestroyDate;
                bUpdated = true;
            }
            
            if (m_Log.IsDebugEnabled == true)
                m_Log.Debug("UpdateSessionLifeTime [Session={0}] [LifeTime={1}s] [Updated={2}] [Timestamp={3}] [OrgTimeStamp={4}] ",
                    this.eventSessionID,
                    iSeconds,
                    bUpdated,
                    m_dtObjectDestroy.ToString("yyyy/MM/ddTHH:mm:ss"),
                    dtTimeBefore.ToString("yyyy/MM/ddTHH:mm:ss"));
        }

        //////////////////////////////////////////////////////////////////////
        public Guid GetCurrentETag()
        {
            // Unlike most methods here, this one does not check the stopped flag before asking the
            // queue.
            return m_EventQueue.GetCurrentETag();
        }

        //////////////////////////////////////////////////////////////////////
        internal DateTime GetCreationTimestamp()
        {
            return m_dtObjectCreated;
        }

        //////////////////////////////////////////////////////////////////////
        internal DateTime GetCurrentSessionLifeTime()
        {
            return m_dtObjectDestroy;
        }

        //////////////////////////////////////////////////////////////////////
        public bool GetEventingStopped()
        {
            return this.m_bObjectStopped;
        }

        //////////////////////////////////////////////////////////////////////
        public bool GetIsValidETag(Guid eTag)
        {
            return m_EventQueue.GetIsValidETag(eTag);
        }

        //////////////////////////////////////////////////////////////////////
        private void FireEventsAvailableEvent()
        {
            // The delegate is copied into a local so that the null check and the call use the same
            // value, even if a handler is removed at the same moment.
            EventHandler hdListener = this.hd as EventHandler;
            if (hdListener != null)
            {
                if (m_Log.IsDebugEnabled == true)
                    m_Log.Debug("FireEventsAvailableEvent [Session={0}] [SessionTimestamp={1}] [SessionCreated={2}]",
                        this.eventSessionID,
                        m_dtObjectDestroy.ToString("yyyy/MM/ddTHH:mm:ss"),
                        m_dtObjectCreated.ToString("yyyy/MM/ddTHH:mm:ss"));

                // Handlers run synchronously on the calling thread. An exception thrown by a
                // handler reaches the caller of AddEvent, ChangeEventTypes or Dispose.
                hdListener(this, new EventArgs());
            }
        }

        //////////////////////////////////////////////////////////////////////
        internal bool AddEvent(object eventObject, EventArgs eventArgument, E_UCEVENTSTORE_ARG_TYPE eventType)
        {
            if (GetEventingStopped() == true)
            {
                return false;
            }

            // The starting point is whether the client subscribed to this exact type. The switch
            // below can widen that.
            bool bTypeEventExists = m_EventParameters.ContainsEventType(eventType);
            bool bSummaryExists = m_EventParameters.ContainsEventType(E_UCEVENTSTORE_ARG_TYPE.EventSummaryResult);

            //////////////////////////////////////////////////////////////////////////
            // If the events summary exists summary and there are same type events
            // this event will be added to the event queue
            switch (eventType)
            {
                ///////////////////////////////////////////////////////////////////////////
                // It is required to add events types for summary like client detail events
                case E_UCEVENTSTORE_ARG_TYPE.MyContactRightChangeEventArgs:
                case E_UCEVENTSTORE_ARG_TYPE.JournalChangeEventArgs:
                case E_UCEVENTSTORE_ARG_TYPE.ConversationEventArgs:
                case E_UCEVENTSTORE_ARG_TYPE.TaskChangeEventArgs:
                case E_UCEVENTSTORE_ARG_TYPE.EventSummaryResult:
                    // For example, a TaskChangeEventArgs is accepted if the client subscribed to
                    // TaskChangeEventArgs itself or to EventSummaryResult.
                    bTypeEventExists |= bSummaryExists;
                    break;
                case E_UCEVENTSTORE_ARG_TYPE.MyUpdateClientContentEventArgs:
                case E_UCEVENTSTORE_ARG_TYPE.MyUpdateClientGroupChangeEventArgs:
                    // These two client-update types are accepted whenever the client subscribed to
                    // ContactChangeEventArgs.
                    bTypeEventExists |= m_EventParameters.ContainsEventType(E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                    break;
            }
            //////////////////////////////////////////////////////////////////////////

            bool bResult = false;
            // An event of a type nobody subscribed to is dropped: the method returns false and the
            // listener is not called.
            if (bTypeEventExists == true)
            {
                bResult = m_EventQueue.Add(eventObject, eventArgument, eventType);
                if (m_Log.IsTraceEnabled == true)
                    m_Log.Trace("AddEvent [Session={0}] [Arg={1}] [Type={2}]",
                        eventSessionID,
                        eventArgument,
                        eventType);

                // The listener is called for every accepted event, whatever the queue's Add
                // returned.
                FireEventsAvailableEvent();
            }

            return bResult;
        }

        //////////////////////////////////////////////////////////////////////
        public void AddEventTypes(List<E_UCEVENTSTORE_ARG_TYPE> typeNames, bool bForceFirstTimeRequest)
        {
            if (GetEventingStopped() == true)
            {
                return;
            }

            // Unlike ChangeEventTypes, this method never calls the listener, even when the set of
            // types changes.
            bool bResult = m_EventParameters.UpdateEventTypes(typeNames, bForceFirstTimeRequest);
            if (m_Log.IsDebugEnabled == true)
                m_Log.Debug("AddEventTypes [Session={0}] [Changed={1}] {2}",
                    eventSessionID,
                    bResult,
                    m_EventParameters.ToString());
        }

        //////////////////////////////////////////////////////////////////////
        public void ResetFirstEventRequest(E_UCEVENTSTORE_ARG_TYPE eventType)
        {
            if (GetEventingStopped() == true)
            {
                return;
            }

            if (m_Log.IsDebugEnabled == true)
                m_Log.Debug("ResetFirstEventRequest [Session={0}] [EventType={1}]",
                    eventSessionID, 
                    eventType);

            m_EventParameters.ResetFirstTime(eventType);
        }

        //////////////////////////////////////////////////////////////////////
        public bool ChangeEventTypes(List<E_UCEVENTSTORE_ARG_TYPE> typeNames, bool bForceFirstTimeRequest)
        {
            if (GetEventingStopped() == true)
            {
                return false;
            }

            if (m_Log.IsDebugEnabled == true)
                m_Log.Debug("[Session={0}] ChangeEventTypes BEFORE {1}",
                    eventSessionID, m_EventParameters.ToString());

            // update event parameters
            bool bResult = false;
            // The listener is called only when the type set actually changed.
            if (m_EventParameters.UpdateEventTypes(typeNames, bForceFirstTimeRequest) == true)
            {
                bResult = true;
                FireEventsAvailableEvent();
            }

            if (m_Log.IsDebugEnabled == true)
                m_Log.Debug("[Session={0}] ChangeEventTypes AFTER [Changed={1}] {2}",
                    eventSessionID, bResult, m_EventParameters.ToString());

            return bResult;
        }

        //////////////////////////////////////////////////////////////////////
        public Dictionary<E_UCEVENTSTORE_ARG_TYPE, bool> GetEventTypes()
        {
            if (GetEventingStopped() == true)
            {
                // A new empty dictionary is returned instead of null, so callers can enumerate the
                // result without checking for null.
                return new Dictionary<E_UCEVENTSTORE_ARG_TYPE,bool>();
            }

            return m_EventParameters.GetEventTypes(false);
        }

        //////////////////////////////////////////////////////////////////////
        public List<EventStorageItem> GetEvents(Guid requestETag, ref Guid responseETag)
        {
            if (GetEventingStopped() == true)
            {
                // The request ETag is echoed back, so the caller sees no progress.
                responseETag = requestETag;
                return null;
            }

            List<EventStorageItem> result = m_EventQueue.GetEvents(requestETag, ref responseETag);
            // Both a null result and an empty list come back as null, so callers only need to test
            // for null.
            if (result == null)
            {
                return null;
            }

            if (result.Count == 0)
            {
                return null;
            }

            if (m_Log.IsDebugEnabled == true)
                m_Log.Debug("GetEvents END [Session={0}] [requestETag={1}] [responseETag={2}] [ResultItems={3}]",
                    this.eventSessionID, requestETag, responseETag, result.Count);

            return result;
        }

        //////////////////////////////////////////////////////////////////////
        public bool GetHasEvents(Guid requestETag)
        {
            if (GetEventingStopped() == true)
            {
                return false;
            }

            return m_EventQueue.GetHasEvents(requestETag);
        }

        //////////////////////////////////////////////////////////////////////
        internal List<EventStorageItem> GetEventQueueOverview()
        {
            if (GetEventingStopped() == true)
            {
                // A stopped session returns null here, not an empty list.
                return null;
            }

            return m_EventQueue.GetOverview();
        }

        //////////////////////////////////////////////////////////////////////
        internal string GetCurrentEventParameters()
        {
            if (GetEventingStopped() == true)
            {
                return null;
            }

            return m_EventParameters.ToString();
        }
        
        //////////////////////////////////////////////////////////////////////
    }
}
