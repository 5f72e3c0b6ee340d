/*
 * Wraps the journal controller of a user's client so that callers can read, count, flag, edit and
 * delete journal entries and receive filtered change events. Nearly every operation forwards to
 * the controller. When the controller hands back an ErrorInfo, it is stored in the user's
 * LastError; a call without an error leaves the previous value in place. GetEvents must run before
 * events flow: it creates the event filter and subscribes to the controller, and FilterEvents
 * returns null until then. Only GetEvents and the two count methods check the user, client and
 * controller for null; the other methods dereference them directly.
 */
using System;
using System.Collections.Generic;
using NLog;
using UCServerConnector.Eventing;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
    /// <summary>
    /// Provides access to the user's journal entries
    /// </summary>
    public class Journal
    {
        private static Logger Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Raised, with the controller's original sender and arguments, for every change whose type
        /// the filter does not exclude.
        /// </summary>
        public event JournalControllerEvent JournalEntryChanged;

        private FilterEvents<JournalEventType> m_filterevents;

        /// <summary>
        /// All requests are routed through this user's client; the reference is set once at
        /// construction.
        /// </summary>
        private readonly User m_User;

        // constructor (forbid conventional construction)

        internal Journal(User user)
        {
            m_User = user;
        }

        public void GetEvents()
        {
            try
            {
                // The filter is created before the null checks, so FilterEvents is non-null after
                // any call, even when no subscription is made. Each call starts with an empty
                // filter and drops earlier exclusions.
                m_filterevents = new FilterEvents<JournalEventType>();

                if (m_User == null)
                {
                    Log.Warn("GetEvents - User is null!");
                    return;
                }
                if (m_User._Client == null)
                {
                    Log.Warn("GetEvents - Client is null!");
                    return;
                }
                if (m_User._Client._JournalController == null)
                {
                    Log.Warn("GetEvents - JournalController is null!");
                    return;
                }

                // This subscription routes controller changes into JournalEntryChanged; no event
                // reaches callers before this line runs.
                m_User._Client._JournalController.JournalEntryChanged += _JournalController_JournalChanged;
            }
            catch (Exception e)
            {
                // Any exception is logged with its message and stack trace and then swallowed, so
                // GetEvents does not throw to its caller.
                string sMessage = String.Format("ControllerException: {0} at {1}", e.Message, e.StackTrace);
                Log.ErrorException(sMessage, e);
            }
        }

        private void _JournalController_JournalChanged(object o, JournalChangeArgs e)
        {
            
            // The handler is attached only after m_filterevents is assigned, so the filter already
            // exists whenever this check runs.
            if (!m_filterevents.Contains(e.EventType))
            {
                if (JournalEntryChanged != null)
                {
                    JournalEntryChanged(o, e);
                }
            }
        }

        /// <summary>
        /// Retrieves the number of missing Journal Incoming Calls
        /// </summary>
        /// <param name="bForceRefresh"></param>
        /// <param name="days"></param>
        /// <returns></returns>
        public long? GetCountMissingIncomingCalls(bool bForceRefresh, int days = 60)
        {
            // Returns null rather than zero when the user, client or controller is missing, which
            // keeps "unknown" apart from "no missed calls". days defaults to 60.
            if (m_User == null)
            {
                Log.Warn("GetCountMissingIncomingCalls - User is null!");
                return null;
            }
            if (m_User._Client == null)
            {
                Log.Warn("GetCountMissingIncomingCalls - Client is null!");
                return null;
            }
            if (m_User._Client._JournalController == null)
            {
                Log.Warn("GetCountMissingIncomingCalls - JournalController is null!");
                return null;
            }

            ErrorInfo oE;
            // The controller takes days first and the refresh flag second, the reverse of this
            // method's parameter order.
            long? iMissingCalls = m_User._Client._JournalController.GetCountMissingIncomingCalls(days, bForceRefresh, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return iMissingCalls;
        }

        /// <summary>
        /// Provides the possibillity to filter specific JournalEvents
        /// </summary>
        /// <example>
        /// _User.Journal.FilterEvents.ExcludeEventType(JournalEventType.JOURNALREAD);
        /// </example>
        public FilterEvents<JournalEventType> FilterEvents
        {
            // This is null until GetEvents has been called. Excluding a type here stops matching
            // changes from being forwarded to JournalEntryChanged.
            get { return m_filterevents; }
        }

        /// <summary>
        /// Gets the count of all Journal Entries.
        /// </summary>
        /// <returns></returns>
        public bool GetEntriesCount(NetDatabaseJournalFindOptions findOptions, out long journalEntriesCount)
        {
            // The count is set to 0 first so that it has a defined value on every early return.
            journalEntriesCount = 0;

            if (m_User == null)
            {
                Log.Warn("GetEntriesCount - User is null!");
                return false;
            }
            if (m_User._Client == null)
            {
                Log.Warn("GetEntriesCount - Client is null!");
                return false;
            }
            if (m_User._Client._JournalController == null)
            {
                Log.Warn("GetEntriesCount - JournalController is null!");
                return false;
            }

            ErrorInfo oError;
            bool bRet = m_User._Client._JournalController.GetJournalEntriesCount(findOptions, out journalEntriesCount, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        /// <summary>
        /// Retrieve the journal entries for the given Offset
        /// </summary>
        /// <returns>False when something went wrong (eg lost connection)
        /// </returns>
        public bool GetEntries(NetDatabaseJournalFindExtendedOptions findOptions, out List<NetDatabaseJournal> journalEntries)
        {
            ErrorInfo oError;

            // The entries are requested for the user's Id, together with the extended find
            // options.
            bool bRet = m_User._Client._JournalController.GetJournalEntries(m_User.Id, findOptions, out journalEntries, out oError);
            // Callers always receive a list: a null result from the controller becomes an empty
            // list, while bRet still reports whether the request succeeded.
            if (journalEntries == null)
            {
                journalEntries = new List<NetDatabaseJournal>();
            }
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        public bool GetEntry(string sJournalEntryID, out NetDatabaseJournal journalEntry)
        {
            ErrorInfo oError;
            // journalEntry is whatever the controller returns through its out parameter; only the
            // return value reports success.
            bool bRet = m_User._Client._JournalController.GetJournalEntry(sJournalEntryID, out journalEntry, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        /// <summary>
        /// Sets Journal Flag to read (Archived)
        /// </summary>
        /// <returns></returns>
        public bool MarkAllEntriesAsRead()
        {
            ErrorInfo oError;
            // Marks every journal entry as read in a single request; the user's LastError changes
            // only if an error comes back.
            bool bRet = m_User._Client._JournalController.MarkAllJournalEntriesAsRead(out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        /// <summary>
        /// Sets read flag of journal entry.
        /// </summary>
        /// <param name="journalEntry">Journal Entry to be updated</param>
        /// <param name="flag">True to set status "read", otherwise False.</param>
        /// <returns></returns>
        public bool UpdateReadFlag(NetDatabaseJournal journalEntry, bool flag)
        {
            ErrorInfo oError;
            // This overload passes the whole entry. The overload below takes a list of connection
            // IDs, so several entries can be flagged in one call.
            bool bRet = m_User._Client._JournalController.UpdateReadFlag(journalEntry, flag, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }
        public bool UpdateReadFlag(List<string> connectionIDList, bool flag)
        {
            ErrorInfo oError;
            bool bRet = m_User._Client._JournalController.UpdateReadFlag(connectionIDList, flag, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        public bool UpdateSubject(NetDatabaseJournal journalEntry, string subject)
        {
            ErrorInfo oError;
            // Only the entry's sConnectionID is sent, so the entry object needs no other field
            // set.
            bool bRet = m_User._Client._JournalController.UpdateSubject(journalEntry.sConnectionID, subject, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        public bool UpdateMemo(NetDatabaseJournal journalEntry, string memoText)
        {
            ErrorInfo oError;
            // As in UpdateSubject, the connection ID identifies the entry whose memo text is
            // replaced.
            bool bRet = m_User._Client._JournalController.UpdateMemo(journalEntry.sConnectionID, memoText, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        /// <summary>
        /// Update the ContactID in Call and Journal entry. This can be used after manual contact assignment
        /// </summary>
        /// <param name="remoteNumberSC"></param>
        /// <param name="remoteContact"></param>
        public bool UpdateCallAndJournalContactAndNumber(string sConnectionID, string remoteNumberSC, NetDatabaseContact remoteContact)
        {
            ErrorInfo oError;
            // The connection ID selects the call and journal entry; the short-code number and the
            // contact are passed through unchanged.
            bool bRet = m_User._Client._JournalController.UpdateCallAndJournalContactAndNumber(sConnectionID, remoteNumberSC, remoteContact, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        public bool DeleteEntry(NetDatabaseJournal journalEntry)
        {
            ErrorInfo oError;
            // Deletes by connection ID. DeleteEntries below hands the full list of entry objects
            // to the controller in one request instead.
            bool bRet = m_User._Client._JournalController.DeleteJournalEntry(journalEntry.sConnectionID, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }
        public bool DeleteEntries(List<NetDatabaseJournal> journalEntries)
        {
            ErrorInfo oError;
            bool bRet = m_User._Client._JournalController.DeleteJournalEntries(journalEntries, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }

        public bool GetOfflineJournal(long maxDays, bool setReadFlag, out List<NetDatabaseJournal> journalEntries)
        {
            ErrorInfo oError;
            // maxDays and setReadFlag are passed straight through; the entries come back through
            // the controller's out parameter unchanged, with no empty-list substitute as in
            // GetEntries.
            bool bRet = m_User._Client._JournalController.GetOfflineJournal(maxDays, setReadFlag, out journalEntries, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }
        public bool GetMissedCalls(int maxDays, bool bForceRequest, out Dictionary<E_JOURNAL_COUNTER_TYPES, long> journalCounters)
        {
            ErrorInfo oError;
            // journalCounters comes from the controller keyed by E_JOURNAL_COUNTER_TYPES; maxDays
            // and bForceRequest are passed through as given.
            bool bRet = m_User._Client._JournalController.GetMissedCalls(maxDays, bForceRequest, out journalCounters, out oError);
            if (oError != null)
            {
                m_User.LastError = oError;
            }
            return bRet;
        }
        public bool CloneCacheDatas(Guid ToUserGuid, Guid FromUserGuid, Guid eTag)
        {
            // Unlike the other operations, this one returns no ErrorInfo, so LastError is left
            // untouched.
            bool bRet = m_User._Client._JournalController.CloneCacheDatas(ToUserGuid, FromUserGuid, eTag);
            return bRet;
        }
    }
}
