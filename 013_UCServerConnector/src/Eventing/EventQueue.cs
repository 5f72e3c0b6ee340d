using System;
using System.Collections.Generic;
using System.Linq;

namespace UCServerConnector.Eventing
{
    /// <summary>
    /// Event queue object for different events
    /// Exists for each client
    /// Items are removed on Access
    /// </summary>
    internal class EventQueue : IDisposable
    {
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        private Guid m_EventingSessionId;
        /// <summary>
        /// Both tags start as fresh random values, so a client must first learn the current tag
        /// before any GetEvents call returns data.
        /// </summary>
        private Guid m_CurrentETag = Guid.NewGuid(), m_OldETag = Guid.NewGuid();
        private readonly object _syncroot = new object();
        private volatile System.Collections.Generic.Queue<EventStorageItem> m_CurrentEventItems;
        private volatile System.Collections.Generic.Queue<EventStorageItem> m_OldEventItems;

        /// <summary>
        /// Initializes a new instance of the EventQueue class
        /// </summary>
        /// <param name="eventingSessionId">EventSessionId</param>
        public EventQueue(Guid eventingSessionId)
        {
            m_EventingSessionId = eventingSessionId;
            m_CurrentEventItems = new System.Collections.Generic.Queue<EventStorageItem>();
            m_OldEventItems = new System.Collections.Generic.Queue<EventStorageItem>();
        }

        /// <summary>
        /// Disposes the Obecjt
        /// </summary>
        public void Dispose()
        {
            lock (_syncroot)
            {
                m_CurrentEventItems.Clear();
                m_OldEventItems.Clear();
            }
        }

        public Guid GetCurrentETag()
        {
            Guid guid;
            lock (_syncroot)
            {
                guid = m_CurrentETag;
            }

            return guid;
        }
        /// <summary>
        /// Both the current and the previous tag count as valid, letting a client repeat its last
        /// request.
        /// </summary>
        public bool GetIsValidETag(Guid eTag)
        {
            lock(_syncroot)
            {
                if (m_CurrentETag == eTag) return true;
                if (m_OldETag == eTag) return true;            
            }

            return false;
        }

        /// <summary>
        /// Adds an event
        /// </summary>
        /// <param name="eventObject">EventObject</param>
        /// <param name="eventArgsIN">EventArgument</param>
        /// <param name="eventType">Type</param>
        /// <returns>true/false</returns>
        public bool Add(object eventObject, EventArgs eventArgsIN, E_UCEVENTSTORE_ARG_TYPE eventType)
        {
            EventStorageItem a;
            a = new EventStorageItem(eventObject,  eventArgsIN, eventType);
            
            lock (_syncroot)
            {
                m_CurrentEventItems.Enqueue(a);
            }
            if (m_Log.IsTraceEnabled) m_Log.Trace("[Session:{0}] [{1}]", m_EventingSessionId.ToString(), a.ToString());
            return true;
        }

        /// <summary>
        /// Overserves, if eventqueue is empty
        /// </summary>
        /// <param name="requestETag">ETag of request</param>
        /// <returns>True, if the eventqueue has unhandled entries, false, otherwise</returns>
        public bool GetHasEvents(Guid requestETag)
        {
            lock (_syncroot)
            {
                // A request with a stale or unknown tag reports no events, even if the queue is
                // not empty.
                if(requestETag != m_CurrentETag)
                    return false;
                return m_CurrentEventItems.Count == 0 ? false : true;
            }
        }

        /// <summary>
        /// Returns Events in queue. Others will be lost
        /// </summary>
        /// <param name="responseETag">ETag of response</param>
        /// <param name="requestETag">ETag of request</param>
        /// <returns>Collection of event items</returns>
        public List<EventStorageItem> GetEvents(Guid requestETag, ref Guid responseETag)
        {            
            lock(_syncroot)
            {                
                // Matching the current tag hands out the queue, keeps it as the old queue with the
                // old tag, and starts an empty queue under a new tag.
                if(requestETag == m_CurrentETag)
                {
                    List<EventStorageItem> queueCpy = null;  
                    queueCpy = m_CurrentEventItems.ToList<EventStorageItem>();
                    m_OldEventItems = m_CurrentEventItems;
                    m_OldETag       = m_CurrentETag;

                    m_CurrentEventItems = new System.Collections.Generic.Queue<EventStorageItem>();
                    m_CurrentETag       = Guid.NewGuid();
                    responseETag        = m_CurrentETag;

                    if(m_Log.IsTraceEnabled) m_Log.Trace("evSession:{0}, {1} items(current) (ETag={2})", m_EventingSessionId.ToString(), queueCpy.Count, responseETag.ToString()); 
                    return queueCpy;
                }
                // A repeat with the previous tag gets the same items again, so a lost response can
                // be retried without losing events.
                if(requestETag == m_OldETag)
                {
                    List<EventStorageItem> queueCpy = m_OldEventItems.ToList<EventStorageItem>();
                    responseETag  = m_CurrentETag;
                    if(m_Log.IsTraceEnabled) m_Log.Trace("evSession:{0}, {1} items(old) (ETag={2})", m_EventingSessionId.ToString(), queueCpy.Count, responseETag.ToString()); 
                    return queueCpy;
                }
                //Nothing to do
                responseETag = m_CurrentETag;
                return null;
            }
        }

        
        /// <summary>
        /// Returns Events in queue. Others will be lost
        /// </summary>
        /// <returns>Collection of event items</returns>
        public List<EventStorageItem> GetEvents()
        {            
            List<EventStorageItem> queueCpy;
            queueCpy = new List<EventStorageItem>();
            
            lock(_syncroot)
            {
                // This overload drains the current queue and ignores tags; the old queue and both
                // tags stay unchanged.
                while(m_CurrentEventItems.Count > 0)
                {
                    EventStorageItem eventItem = m_CurrentEventItems.Dequeue();
                    queueCpy.Add(eventItem);
                }
            }
            return queueCpy;
        }

        /// <summary>
        /// Clears queue
        /// </summary>
        internal void Clear()
        {
            lock(_syncroot)
            {
                m_CurrentEventItems.Clear();
            }
        }

        /// <summary>
        /// Gether Overview. plain copy of stored items.
        /// Nothing will be removed
        /// </summary>
        /// <returns>Items</returns>
        internal List<EventStorageItem> GetOverview()
        {
            lock (_syncroot)
            {
                return m_CurrentEventItems.ToList<EventStorageItem>();
            }
        }
    }
}
