/*
 * Holds the event-argument types for AV call events, contact changes and contact status changes,
 * which expose their data only through read-only getters. AVCallEventArgs and ContactChangeArgs
 * pair an event-type enum with an untyped new value, so a subscriber checks the type before
 * casting. ContactChangeArgs4Store extends the contact variant with the previous value and,
 * through its longer constructor, old and new right data. ContactStatusChangeEventArgs carries the
 * cloned new and old status entries together with the search's Guid and client-side id. Every
 * constructor here is internal, so only code in this assembly creates these objects.
 */
using System;
using UCServerConnector.Model;

namespace UCServerConnector
{
    /// <summary>
    /// The meaning and runtime type of newValue depend on EventType, so subscribers switch on
    /// EventType before casting.
    /// </summary>
    public class AVCallEventArgs : EventArgs
    {
        private E_AV_EVENTTYPE m_eventType;
        private object m_newValue;

        /// <summary>
        /// Stores both arguments as given without null checks, so newValue may be null.
        /// </summary>
        internal AVCallEventArgs(E_AV_EVENTTYPE eventType, object newAVArgObject)
        {
            m_eventType = eventType;
            m_newValue = newAVArgObject;
        }

        public E_AV_EVENTTYPE EventType
        {
            get { return m_eventType; }
        }

        public object newValue
        {
            get { return m_newValue; }
        }
    }
}

namespace UCServerConnector.EventingArgs
{
    #region Eventing ArgListener

    /// <summary>
    /// Defines my Contact Values to provide if any changes occur
    /// </summary>
    public class ContactChangeArgs : EventArgs
    {
        private ContactChangeEventType m_EventType;
        private object m_newValue;

        /// <summary>
        /// Stores both arguments as given; NewValue is untyped and may be null.
        /// </summary>
        internal ContactChangeArgs(ContactChangeEventType EventType, object NewValue)
        {
            m_EventType = EventType;
            m_newValue = NewValue;
        }

        /// <summary>
        /// Type of Event
        /// </summary>
        public ContactChangeEventType EventType
        {
            get { return m_EventType; }
        }

        /// <summary>
        /// New Value
        /// </summary>
        public object newValue
        {
            get { return m_newValue; }
        }
    }

    /// <summary>
    /// Defines my Contact Values to provide if any changes occur
    /// </summary>
    public class ContactChangeArgs4Store : ContactChangeArgs
    {
        /// <summary>
        /// Holds the value before the change; it is set only by the derived constructors below.
        /// </summary>
        private object m_oldValue;
        /// <summary>
        /// Both right-data fields stay null when the three-argument constructor is used.
        /// </summary>
        private DynamicRightProviderDatas m_OldRightData;
        private DynamicRightProviderDatas m_NewRightData;

        /// <summary>
        /// Old Value
        /// </summary>
        public object oldValue
        {
            get { return m_oldValue; }
        }

        public DynamicRightProviderDatas OldRightData
        {
            get { return m_OldRightData; }
        }

        public DynamicRightProviderDatas NewRightData
        {
            get { return m_NewRightData; }
        }

        internal ContactChangeArgs4Store(ContactChangeEventType eventType, object oldValue, object newValue)
            : base(eventType, newValue)
        {
            m_oldValue = oldValue;
        }

        /// <summary>
        /// Chains to the three-argument constructor so the event type and both values are set
        /// first, then adds the right data.
        /// </summary>
        internal ContactChangeArgs4Store(ContactChangeEventType eventType, object oldValue, object newValue,
                                         DynamicRightProviderDatas oldRightData, DynamicRightProviderDatas newRightData)
            : this(eventType, oldValue, newValue)
        {
            m_OldRightData = oldRightData;
            m_NewRightData = newRightData;
        }
    }
    #endregion

    public class ContactStatusChangeEventArgs : EventArgs
    {
        private ContactStatusResultEntry m_NewValue;
        private ContactStatusResultEntry m_OldValue;
        private Guid m_gSearchID;
        private long m_lClientSearchId;

        public ContactStatusResultEntry NewValue
        {
            get { return m_NewValue; }
            private set { m_NewValue = value; }
        }

        /// <summary>
        /// Value before the change appeared
        /// <para>WARNING: newValue obviously just works for regular searches, which are announced</para>
        /// </summary>
        public ContactStatusResultEntry OldValue
        {
            get { return m_OldValue; }
            private set { m_OldValue = value; }
        }

        public Guid gSearchID
        {
            get { return m_gSearchID; }
            private set { m_gSearchID = value; }
        }

        public long lClientSearchId
        {
            get { return m_lClientSearchId; }
            private set { m_lClientSearchId = value; }
        }

        /// <summary>
        /// newValue is mandatory and oldValue is optional; each non-null entry is stored as the
        /// result of its Clone call, not as the caller's reference.
        /// </summary>
        internal ContactStatusChangeEventArgs(ContactStatusResultEntry newValue, ContactStatusResultEntry oldValue,
                                              Guid searchGuid, long clientSearchId)
        {
            if (newValue != null)
            {
                NewValue = (ContactStatusResultEntry) newValue.Clone();
            }
            else
            {
                // A null newValue throws here, before OldValue or either search id is assigned.
                throw new ArgumentNullException("newValue");
            }
            //oldValue IS allowed to be null!
            if (oldValue != null)
            {
                // With a null oldValue this step is skipped and OldValue keeps its default of
                // null, so subscribers must check it.
                OldValue = (ContactStatusResultEntry) oldValue.Clone();
            }
            // The search Guid and client search id are stored unchecked; Guid.Empty or 0 pass
            // through unchanged.
            gSearchID = searchGuid;
            lClientSearchId = clientSearchId;
        }
    }
}
