using System;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    /// <summary>
    /// Defines Journal Values to provide if any changes occur
    /// </summary>
    public class JournalChangeArgs : EventArgs
    {
        private readonly NetDatabaseJournal m_journalEntry;
        private JournalEventType m_eventTyp;
        private long m_nFlags;

        public JournalEventType EventType
        {
            get { return m_eventTyp; }
        }

        public NetDatabaseJournal JournalEntry
        {
            get { return m_journalEntry; }
        }

        /// <summary>
        /// The reason is stored as a long but exposed through an int cast, so only the low 32 bits
        /// are interpreted.
        /// </summary>
        public JournalEventReason Reason
        {
            get { return (JournalEventReason)(int)m_nFlags; }
            set { m_nFlags = (int)value; }
        }

        /// <summary> 
        /// manages the properties for the current optional parameter
        /// <para>object initialisated with empty optional parameter class</para>
        /// </summary>
        private OptionalParameters m_optionalParameters = new OptionalParameters();

        /// <summary>
        /// Despite its name, the flags parameter is the event type; the numeric reason goes into
        /// m_nFlags.
        /// </summary>
        internal JournalChangeArgs(JournalEventType flags, NetDatabaseJournal journalEntry, long journalEventReason, OptionalParameters optionalParameters)
        {
            m_eventTyp = flags;
            m_journalEntry = journalEntry;
            m_nFlags = journalEventReason;
            // The field initialiser is overwritten here, so a null argument leaves the parameters
            // null.
            m_optionalParameters = optionalParameters;
        }
    }
}
