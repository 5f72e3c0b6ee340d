/*
 * Wraps the server's journal (call history) operations for one client connection and keeps a local
 * tally of missed entries per call category. Each request method builds an ASN.1 argument, invokes
 * the matching remote operation synchronously and turns the protocol result code into a bool plus
 * an ErrorInfo. GetMissedCalls asks the server for unread, unconnected inbound entries, sorts them
 * into four counter types and stores both the lists and their counts. Change notifications from
 * the server then keep those lists, the counts and every cached journal search result current
 * before the change is re-raised as JournalEntryChanged. The constructor attaches the notification
 * handler and CleanUp detaches it and empties the missed lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ENetASNLibV4;
using System.Collections;
using ENetCLRLib;
using Jallavik.Shared.Common;
using UCServerConnector.Caching;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;
using Com.Garlabex.Asn1.Runtime;

/**ASN1
JournalController :: {
  MODULE enetasn1v1   

  IMPORTS asnJournalEntryChanged FROM ENetASNLibInterfaceROSE; 
  IMPORTS asnGetJournalEntries, asnGetJournalEntriesCount, asnMarkAllJournalEntriesAsRead, asnUpdateJournalReadFlag FROM ENetASNLibInterfaceROSE; 
  IMPORTS asnUpdateJournalSubject, asnUpdateJournalMemo FROM ENetASNLibInterfaceROSE;
  IMPORTS asnDeleteJournalEntries FROM ENetASNLibInterfaceROSE; 
  IMPORTS asnJournalEntryGet FROM ENetASNLibInterfaceROSE; 
  IMPORTS asnGetOfflineJournal FROM ENetASNLibInterfaceROSE; 

}
**/
namespace UCServerConnector.Controller
{
    /// <summary>
    /// Shared state is guarded per dictionary by locking its SyncRoot; where locks nest, the shown
    /// code takes them in the order _syncroot, missed list, counters and never the reverse, which
    /// new code should keep to avoid deadlocks.
    /// </summary>
    internal class JournalController : ControllerBase
    {
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Missed entries per counter type, matched by sConnectionID. GetMissedCalls rebuilds it as
        /// a whole and the change handler edits it one entry at a time.
        /// </summary>
        private volatile Dictionary<E_JOURNAL_COUNTER_TYPES, List<NetDatabaseJournal>> m_missingCallJournalList;
        /// <summary>
        /// Number of missed entries per counter type, kept equal to the list lengths in
        /// m_missingCallJournalList; readers get a copy through GetJournalCounters.
        /// </summary>
        private volatile Dictionary<E_JOURNAL_COUNTER_TYPES, Int64> m_JournalCounters;
        /// <summary>
        /// Last known PBX missed count. It is null until the first successful query and again after
        /// CleanUp, and a null value makes GetCountMissingIncomingCalls query the server.
        /// </summary>
        private Nullable<Int64> m_nMissingCallCounter;

        /// <summary>
        /// Raised after every change notification for this client's own line user, once the missed
        /// lists, counters and cache have been updated; notifications for other users raise
        /// nothing.
        /// </summary>
        public event JournalControllerEvent JournalEntryChanged;


        /// <summary>
        /// Detaches the handler first so no notification can refill the missed lists while they are
        /// emptied, then resets the PBX count so the next GetCountMissingIncomingCalls call queries
        /// the server; base cleanup runs last.
        /// </summary>
        protected internal override void CleanUp()
        {
            // Removing with a freshly built delegate still detaches the handler added in the
            // constructor, because delegate equality compares target and method.
            m_Connection.protocol.JournalEntryChanged -= new ENetROSEInterfaceROSE.asnJournalEntryChanged(protocol_JournalEntryChanged);

            lock (((ICollection)m_missingCallJournalList).SyncRoot)
            {
                m_missingCallJournalList.Clear();
            }
	        m_nMissingCallCounter = null;

	        base.CleanUp();
        }
        
      /*
       * events
       */
        private void protocol_JournalEntryChanged(object sender, AsnJournalEntryChangedArgument argument)
        {
            // Handles one server change notification: filters out foreign entries, decides whether
            // the entry counts as missed, updates the missed list and counter for its category,
            // patches cached searches, optionally stores the event and finally re-raises it.
            JournalChangeArgs eventArgs = new JournalChangeArgs(UCServerConnector.EventingArgs.JournalEventType.JournalEntryChanged, 
                new NetDatabaseJournal(argument.journalEntry), 
                argument.iFlags.mValue, 
                new OptionalParameters(argument.optionalParams));

		    //Fremdes Journal ???
            if (eventArgs.JournalEntry.sLineUserName.Equals(m_Client._MyContactController._Contact.remoteContact.sCtiServerUserName) == false)
            {
                // Entries belonging to another CTI user leave lists, counters and cache untouched.
                return;
            }

            // default - checkt for flag "missedCalls"
            bool isMissed = true;

            // Jeder komische Rufyp wird nicht sofort gecheckt
            if (eventArgs.JournalEntry.lOrigin == (long)E_JOURNAL_ORIGIN.OUTBOUND)
            {
                // An entry counts as missed only if it is not outbound, was never connected and is
                // unread; these are the same conditions GetMissedCalls sends as filter flags, so
                // event updates and full queries agree.
                isMissed = false;
            }
            else if (eventArgs.JournalEntry.lDurationConnected > 0)
            {
                // hatte den Anruf mindestens eine Sekunde
                isMissed = false;   
            }
            else if (eventArgs.JournalEntry.lReadFlag != 0)
            {
                isMissed = false;
            }

            string sCurrentConnectionId = eventArgs.JournalEntry.sConnectionID;
            // The category mapping here matches the switch in GetMissedCalls; both must change
            // together or counts from events and from queries will drift apart.
            E_JOURNAL_COUNTER_TYPES counterType = E_JOURNAL_COUNTER_TYPES.OtherCalls;

            switch (eventArgs.JournalEntry.eJournalCalltype)        // new value
            {
                case E_JOURNAL_CALLTYPE.callTypePBX: 
                    counterType = E_JOURNAL_COUNTER_TYPES.PBXCalls;
                    break;

                case E_JOURNAL_CALLTYPE.callTypeAudioVideoChat:
                case E_JOURNAL_CALLTYPE.callTypeVideoChat:
                case E_JOURNAL_CALLTYPE.callTypeAudioChat:
                    // The three audio and video chat types share one counter.
                    counterType = E_JOURNAL_COUNTER_TYPES.AVCalls;
                    break;

                case E_JOURNAL_CALLTYPE.callTypeIMChat:
                    counterType = E_JOURNAL_COUNTER_TYPES.IMTextChats;
                    break;

                default:
                    counterType = E_JOURNAL_COUNTER_TYPES.OtherCalls; 
                    break;
            }

            List<NetDatabaseJournal> entries;
            // The lock is held across the list edit and the counter update; Monitor locks are
            // reentrant, so UpdateJournalMissedAndCounters can take the same lock again on this
            // thread.
            lock (((ICollection)m_missingCallJournalList).SyncRoot)
            {
                // A first event for a category before any GetMissedCalls run creates an empty
                // list, so that category starts counting from zero.
                if (m_missingCallJournalList.TryGetValue(counterType, out entries) == false)
                {
                    entries = new List<NetDatabaseJournal>();

                    m_missingCallJournalList.Add(counterType, entries);
                }


            // NEW has no case: nothing is removed and the entry is only added below if it is
            // missed.
            switch (eventArgs.Reason)
            {
                case JournalEventReason.DELETE:
                    // A delete removes every entry with this connection ID whether or not it was
                    // missed.
                    entries.RemoveAll(j => j.sConnectionID == sCurrentConnectionId);
                    isMissed = false;           // wird gelöscht, dann überspringen wir auch die AddRange/Update, was noch passieren würde
                    break;

                case JournalEventReason.MODIFY:
                    if (isMissed == false)
                    {
                        // A modify that makes the entry answered or read drops it. A modify that
                        // leaves it missed changes nothing here, and the check below finds the ID
                        // already present and adds nothing.
                        entries.RemoveAll(j => j.sConnectionID == sCurrentConnectionId);
                    }
                    break;
            }

            if (isMissed)
            {
                // Example: list empty, NEW unread inbound PBX entry with connection ID A and
                // duration 0 is added and the PBX counter goes 0 to 1; a later MODIFY for A with
                // lReadFlag 1 removes it and the counter goes back to 0. A repeated NEW for A is
                // not added twice.
                bool isNew = entries.All(item => item.sConnectionID != sCurrentConnectionId);

                if (isNew)
                {
                    entries.Add(eventArgs.JournalEntry);        // add new
                }
            }


            // update counters
            UpdateJournalMissedAndCounters(counterType, entries);
            }

            // Runs after the missed-list lock is released and takes the cache lock on its own. It
            // returns the previous version of a replaced entry, or null for adds and deletes.
            NetDatabaseJournal journalEntry = GetAndUpdateCache(eventArgs.Reason, eventArgs.JournalEntry);

            // When the client records events, the prior version travels with the stored event.
            if (m_Client._bStoreEvents)
            {
                m_Client.AddEvent(journalEntry, eventArgs, E_UCEVENTSTORE_ARG_TYPE.JournalChangeEventArgs);
            }

            // Raised last so subscribers already see the updated counters and cache.
            OnJournalChanges(eventArgs);
        }

        /// <summary>
        /// Replaces the missed list for one counter type and sets that counter to the list's count.
        /// The two dictionaries are locked one after the other, so a reader can briefly see a list
        /// and a count that do not yet match.
        /// </summary>
        private void UpdateJournalMissedAndCounters(E_JOURNAL_COUNTER_TYPES counterType, List<NetDatabaseJournal> journalEntries)
        {
            lock (((ICollection)m_missingCallJournalList).SyncRoot)
            {
                // The only shown caller passes the list already stored under counterType, so this
                // assignment puts back the same object and the real change is the count below.
                if (!m_missingCallJournalList.ContainsKey(counterType))
                {
                    m_missingCallJournalList.Add(counterType, journalEntries);
                }
                else
                {
                    m_missingCallJournalList[counterType] = journalEntries;
                }
            }

            lock (((ICollection)m_JournalCounters).SyncRoot)
            {
                if (!m_JournalCounters.ContainsKey(counterType))
                {
                    m_JournalCounters.Add(counterType, journalEntries.Count());
                }
                else
                {
                    m_JournalCounters[counterType] = journalEntries.Count();
                }
            }
        }


        private NetDatabaseJournal GetAndUpdateCache(JournalEventReason eventReason, NetDatabaseJournal journalEntry)
        {
            // Stays null unless an existing cached entry is replaced.
            NetDatabaseJournal preliminaryJournalEntry = null;

            // Held for the whole walk so no other code taking the same lock changes cache entries
            // or their lists meanwhile; the cast requires m_cacheManager to implement ICollection.
            lock (((ICollection)m_cacheManager).SyncRoot)
            {
                // CacheUserItem
                string sCurrentConnectionId = journalEntry.sConnectionID;

                // Every cached user item is visited, so a change reaches the cached searches of
                // all users, not only this client's.
                Dictionary<Guid, CacheUserItem> allCacheResults = m_cacheManager.GetAllCacheResults();

                foreach (CacheUserItem cacheItem in allCacheResults.Values)
                {
                    List<CacheManagerResultItem> cacheManagerResultItemList = cacheItem.GetCacheItems();

                    //CacheManagerResultItem
                    foreach (CacheManagerResultItem cacheManagerResultItem in cacheManagerResultItemList)
                    {
                        // Cache items that hold other kinds of results are skipped.
                        JournalCacheResult journalCacheResult = cacheManagerResultItem.result as JournalCacheResult;

                        if (journalCacheResult == null)
                        {
                            continue;
                        }

                        switch (eventReason)
                        {
                            case JournalEventReason.DELETE:
                                // A delete removes the entry from each cached journal search that
                                // holds it.
                                journalCacheResult.JournalEntries.RemoveAll(j => j.sConnectionID == sCurrentConnectionId);
                                break;

                            case JournalEventReason.MODIFY:
                                // A modify never adds: this continue moves on to the next result
                                // item when this search does not hold the entry.
                                if(journalCacheResult.JournalEntries.All(j => j.sConnectionID != sCurrentConnectionId))
                                {
                                    continue;
                                }

                                for (int i = 0; i < journalCacheResult.JournalEntries.Count; i++)
                                {
                                    if (journalCacheResult.JournalEntries[i].sConnectionID == sCurrentConnectionId)
                                    {
                                        // The copy is taken before the slot is overwritten so the
                                        // returned value keeps the prior state; if several cached
                                        // searches hold the entry, the copy from the last one
                                        // replaced is returned.
                                        preliminaryJournalEntry = (NetDatabaseJournal)journalCacheResult.JournalEntries[i].Clone();

                                        // The same journalEntry object is stored into every
                                        // matching search.
                                        journalCacheResult.JournalEntries[i] = journalEntry;
                                        break;
                                    }
                                }
                                break;

                            case JournalEventReason.NEW:
                                // A new entry is appended to each cached journal search that lacks
                                // it, regardless of that search's own filter; if it is already
                                // present, as with a repeated notification, it is replaced like a
                                // modify.
                                if (journalCacheResult.JournalEntries.All(j => j.sConnectionID != sCurrentConnectionId))
                                {
                                    journalCacheResult.JournalEntries.Add(journalEntry);
                                }
                                else
                                {
                                    for (int i = 0; i < journalCacheResult.JournalEntries.Count; i++)
                                    {
                                        if (journalCacheResult.JournalEntries[i].sConnectionID == sCurrentConnectionId)
                                        {
                                            preliminaryJournalEntry = (NetDatabaseJournal)journalCacheResult.JournalEntries[i].Clone();

                                            journalCacheResult.JournalEntries[i] = journalEntry;
                                            break;
                                        }
                                    }
                                }
                                break;

                        }
                    }
                }
            }

            return preliminaryJournalEntry;
        }

        private void OnJournalChanges(JournalChangeArgs e)
        {
            // The handler is copied first so an unsubscription on another thread between the null
            // check and the call cannot leave a null delegate.
            JournalControllerEvent journalEntryChanged = JournalEntryChanged;

            if (journalEntryChanged != null)
            {
                journalEntryChanged(this, e);
            }
        }

      /*
       * functions
       */
        internal JournalController(Client client)
            : base(client)
        {
            // Both dictionaries exist before the handler is attached, so a notification arriving
            // right away never finds them null.
            m_missingCallJournalList = new Dictionary<E_JOURNAL_COUNTER_TYPES, List<NetDatabaseJournal>>();
            m_JournalCounters = new Dictionary<E_JOURNAL_COUNTER_TYPES, long>();

            // The handler stays attached until CleanUp detaches it.
            m_Connection.protocol.JournalEntryChanged += new ENetROSEInterfaceROSE.asnJournalEntryChanged(protocol_JournalEntryChanged);
        }


        /// <summary>
        /// Returns journal entries either from a cached search or from the server. newSearch and
        /// eTag decide the source: a named eTag with newSearch false reads the cache, newSearch
        /// true queries and caches, and an unset newSearch queries without caching.
        /// </summary>
        internal Boolean GetJournalEntries(Guid userGuid, 
                                            NetDatabaseJournalFindExtendedOptions findOptions,
                                            out List<NetDatabaseJournal> journalEntries,
                                            out ErrorInfo error4User)
        {
            // The out values are set first so every return path leaves them defined.
            error4User = null;
            journalEntries = null;

            if (findOptions.lMaxNumEntries <= 0)
            {
                // A non-positive maximum becomes 1000 before the options are converted, so the
                // ASN.1 argument built next carries the default.
                findOptions.lMaxNumEntries = 1000;
            }

            AsnGetJournalEntriesArgument argument = new AsnGetJournalEntriesArgument(findOptions.GetAsnObject());

		    AsnGetJournalEntriesResult result = new AsnGetJournalEntriesResult();

            AsnRequestError requestError = new AsnRequestError();

            // Any search that sets newSearch, true or false, must name an eTag to read or store
            // the cached result under; this also catches newSearch false with no eTag before the
            // cache lookup.
            if (findOptions.newSearch != null && findOptions.eTag == Guid.Empty)
            {
                error4User = new ErrorInfo(-5, -1, "Es wurde kein ETag angebenen.", E_ERRORSOURCE.PUBLIC);
                return false;
            }

            if (findOptions.newSearch == false && findOptions.eTag != Guid.Empty)
            {
                // Served from the cache with no server call; the cast relies on the result stored
                // under this eTag being a journal result.
                JournalCacheResult journalCacheResult = (JournalCacheResult)m_cacheManager.GetCacheResultDatas(userGuid, findOptions.eTag);

                if (journalCacheResult != null)
                {
                    journalEntries = journalCacheResult.JournalEntries;
                    return true;
                }
                else
                {
                    error4User = new ErrorInfo(-5, -1, "Der ETag ist ungültig.", E_ERRORSOURCE.PUBLIC);
                    return false;
                }
            }


            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetJournalEntries {0}", m_Client.ToLogString());
            }

            // Blocks until the server answers; the return value is a protocol code, not an entry
            // count.
            Int64 error = m_Connection.protocol.Invoke_asnGetJournalEntries(argument, result, requestError, -1);
            
            switch ((E_PROTOCOLERROR)error)
            {
                // Each ASN.1 element is wrapped in a NetDatabaseJournal in server order.
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        journalEntries = new List<NetDatabaseJournal>();

                        foreach (AsnNetDatabaseJournal journalEntry in result.journalList.elements)
                        {
                            NetDatabaseJournal databaseJournal = new NetDatabaseJournal(journalEntry);

                            journalEntries.Add(databaseJournal);
                        }

                        if (findOptions.newSearch == true)
                        {
                            JournalCacheResult journalCacheResult = new JournalCacheResult(journalEntries);

                            // Stored under the user and eTag so a later call with newSearch false
                            // and the same eTag gets this list, and GetAndUpdateCache keeps it
                            // current as change notifications arrive.
                            m_cacheManager.AddOrUpdateCache(userGuid, findOptions.eTag, journalCacheResult, 0);
                        }

                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        // For a ROSE error the server's details in requestError become the
                        // user-facing error.
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        // Any other code is turned into a PRIVATE error whose text comes from
                        // GetErrorString.
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Returns the PBX missed count for the last days, querying the server when no count is
        /// stored or a refresh is forced, and otherwise reading the counter kept up to date by
        /// change notifications. Returns null on query failure.
        /// </summary>
        internal Nullable<Int64> GetCountMissingIncomingCalls(int days, bool bForceRefresh, out ErrorInfo error4user)
        {
            error4user = null;

            lock (_syncroot)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetCountMissingIncomingCalls START [Forced={0}] [Counter={1}] {2}", bForceRefresh, m_nMissingCallCounter, m_Client.ToLogString());
                }


                // No stored count means there is nothing to read, so a server query is forced.
                if (m_nMissingCallCounter.HasValue == false)
                {
                    bForceRefresh = true;
                }

                if (m_nMissingCallCounter.HasValue == false || bForceRefresh)
                {
                    Dictionary<E_JOURNAL_COUNTER_TYPES, Int64> journalCounters;
                    // bForceRefresh is always true when this point is reached, so GetMissedCalls
                    // always queries the server from here.
                    if(GetMissedCalls(days, bForceRefresh, out journalCounters, out error4user) == false)
                    {
                        // On failure the stored count keeps its earlier value, which may still be
                        // null.
                        m_Log.Error("Error in GetJournalEntries/GetMissedCalls {0} {1}", error4user.GetError4Log(), m_Client.ToLogString());
                        return null;
                    }

                    // A successful forced GetMissedCalls always fills the PBX key, so this lookup
                    // cannot miss.
                    m_nMissingCallCounter = journalCounters[E_JOURNAL_COUNTER_TYPES.PBXCalls];

                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("GetCountMissingIncomingCalls END [Forced={0}] [Counter={1}] {2}", bForceRefresh, m_nMissingCallCounter, m_Client.ToLogString());
                    }
                }
                else
                {
                    // GetJournalCounters seeds missing keys with zero, so this lookup always
                    // succeeds.
                    m_nMissingCallCounter = GetJournalCounters()[E_JOURNAL_COUNTER_TYPES.PBXCalls];
                }
            }

            return m_nMissingCallCounter;
        }


        /// <summary>
        /// Fills journalCounters with the missed count per category. Without bForceRequest it
        /// copies the stored counters; with it, it queries the server and rebuilds both the missed
        /// lists and the counters.
        /// </summary>
        internal bool GetMissedCalls(int days, bool bForceRequest, out Dictionary<E_JOURNAL_COUNTER_TYPES, Int64> journalCounters, out ErrorInfo error4user)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetMissedCalls START ({0} days) {1}", days, m_Client.ToLogString());
            }


            error4user = null;
            journalCounters = null;

            // use the stored counters unless a request is forced
            if (bForceRequest == false)
            {
                // A copy of the stored counters; no server call is made.
                journalCounters = GetJournalCounters();

                m_nMissingCallCounter = journalCounters.ContainsKey(E_JOURNAL_COUNTER_TYPES.PBXCalls) ? journalCounters[E_JOURNAL_COUNTER_TYPES.PBXCalls] : 0;
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetMissedCalls [Forced={0}] [Counter={1}] {2}",  bForceRequest, m_nMissingCallCounter, m_Client.ToLogString());
                }

                return true;
            }


            // The three filter flags match the handler's missed test: inbound, never connected,
            // unread.
            NetDatabaseJournalFindExtendedOptions jourSearch = new NetDatabaseJournalFindExtendedOptions {
                bsFlags = (E_JOURNAL_FILTER_FLAGS.Inbound | E_JOURNAL_FILTER_FLAGS.NotConnected|  E_JOURNAL_FILTER_FLAGS.UnreadOnly),
                lMaxNumEntries = 500,
                dateStartTimeFrom = DateTime.Now.Subtract(new TimeSpan(days, 0, 0, 0)).ToUniversalTime(),
                dateStartTimeTo = DateTime.MinValue     // ab jetzt bis in ewigkeit
            };

            List<NetDatabaseJournal> databaseCalls;
            // Guid.Empty is passed as the user for this query.
            if(GetJournalEntries(Guid.Empty, jourSearch, out databaseCalls, out error4user) == false)
            {
                m_Log.Error("Error in GetMissedCalls/GetJournalEntries {0} {1}", error4user.GetError4Log(), m_Client.ToLogString());
                return false;
            }

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetMissedCalls (Count={0}) {1}", databaseCalls.Count, m_Client.ToLogString());
            }


            // One list per category, filled with the same mapping the change handler uses.
            List<NetDatabaseJournal> missedPbxCalls = new List<NetDatabaseJournal>();
            List<NetDatabaseJournal> missedAVCalls = new List<NetDatabaseJournal>();
            List<NetDatabaseJournal> missedTextChats = new List<NetDatabaseJournal>();
            List<NetDatabaseJournal> missedOtherCalls = new List<NetDatabaseJournal>();


            // generate counters
            foreach (NetDatabaseJournal call in databaseCalls)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetMissedCalls [ID={0}] [Typ={1}] {2}", call.sConnectionID, call.eJournalCalltype, m_Client.ToLogString());
                }

                switch (call.eJournalCalltype)
                {
                    case E_JOURNAL_CALLTYPE.callTypePBX:
                        {
                            missedPbxCalls.Add(call);

                            break;
                        }

                    case E_JOURNAL_CALLTYPE.callTypeAudioVideoChat:
                    case E_JOURNAL_CALLTYPE.callTypeVideoChat:
                    case E_JOURNAL_CALLTYPE.callTypeAudioChat:

                        {
                            missedAVCalls.Add(call);
                            break;
                        }

                    case E_JOURNAL_CALLTYPE.callTypeIMChat:
                        {
                            missedTextChats.Add(call);
                            break;
                        }

                    default:
                        {
                            missedOtherCalls.Add(call);
                            break; 
                        }
                }
            }


            // All four keys are always present, with zero for categories that had no entries.
            journalCounters = new Dictionary<E_JOURNAL_COUNTER_TYPES, Int64>();
            journalCounters.Add(E_JOURNAL_COUNTER_TYPES.PBXCalls, missedPbxCalls.Count);
            journalCounters.Add(E_JOURNAL_COUNTER_TYPES.AVCalls, missedAVCalls.Count);
            journalCounters.Add(E_JOURNAL_COUNTER_TYPES.IMTextChats, missedTextChats.Count);
            journalCounters.Add(E_JOURNAL_COUNTER_TYPES.OtherCalls, missedOtherCalls.Count);


            // list of journal entries for missed calls and so on
            lock (((ICollection)m_missingCallJournalList).SyncRoot)
            {
                // Clear comes first because Dictionary.Add throws on a key that already exists.
                m_missingCallJournalList.Clear();
                m_missingCallJournalList.Add(E_JOURNAL_COUNTER_TYPES.PBXCalls, missedPbxCalls);
                m_missingCallJournalList.Add(E_JOURNAL_COUNTER_TYPES.AVCalls, missedAVCalls);
                m_missingCallJournalList.Add(E_JOURNAL_COUNTER_TYPES.IMTextChats, missedTextChats);
                m_missingCallJournalList.Add(E_JOURNAL_COUNTER_TYPES.OtherCalls, missedOtherCalls);


                // Set inside the lock so it changes together with the rebuilt lists.
                m_nMissingCallCounter = missedPbxCalls.Count;
            }


            // update counters
            UpdateJournalCounters(missedPbxCalls, missedAVCalls, missedTextChats, missedOtherCalls);


            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetMissedCalls END [MissingSummary={0}] {1}", m_nMissingCallCounter, m_Client.ToLogString());
            }

            return true;
        }


        /// <summary>
        /// Returns a new dictionary with all four categories, so callers can change it freely
        /// without touching the stored counters. Categories never counted yet are stored and
        /// returned as zero; before any query or event all four are zero.
        /// </summary>
        private Dictionary<E_JOURNAL_COUNTER_TYPES, Int64> GetJournalCounters()
        {
            Dictionary<E_JOURNAL_COUNTER_TYPES, Int64> journalCounters = new Dictionary<E_JOURNAL_COUNTER_TYPES, Int64>();

            lock (((ICollection)m_JournalCounters).SyncRoot)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("GetJournalCounters {0}", m_Client.ToLogString());
                }


                // Seeding the stored dictionary as well keeps later indexer reads on it from
                // throwing.
                if (!m_JournalCounters.ContainsKey(E_JOURNAL_COUNTER_TYPES.PBXCalls))
                {
                    m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.PBXCalls, 0);
                }
                journalCounters.Add(E_JOURNAL_COUNTER_TYPES.PBXCalls, m_JournalCounters[E_JOURNAL_COUNTER_TYPES.PBXCalls]);

                if (!m_JournalCounters.ContainsKey(E_JOURNAL_COUNTER_TYPES.IMTextChats))
                {
                    m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.IMTextChats, 0);
                }
                journalCounters.Add(E_JOURNAL_COUNTER_TYPES.IMTextChats, m_JournalCounters[E_JOURNAL_COUNTER_TYPES.IMTextChats]);

                if (!m_JournalCounters.ContainsKey(E_JOURNAL_COUNTER_TYPES.AVCalls))
                {
                    m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.AVCalls, 0);
                }
                journalCounters.Add(E_JOURNAL_COUNTER_TYPES.AVCalls, m_JournalCounters[E_JOURNAL_COUNTER_TYPES.AVCalls]);

                if (!m_JournalCounters.ContainsKey(E_JOURNAL_COUNTER_TYPES.OtherCalls))
                {
                    m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.OtherCalls, 0);
                }
                journalCounters.Add(E_JOURNAL_COUNTER_TYPES.OtherCalls, m_JournalCounters[E_JOURNAL_COUNTER_TYPES.OtherCalls]);

            }

            return journalCounters;
        }

        /// <summary>
        /// Replaces all stored counters with the lengths of the four given lists.
        /// </summary>
        private void UpdateJournalCounters(List<NetDatabaseJournal> missedPbxCalls, List<NetDatabaseJournal> missedAVCalls, List<NetDatabaseJournal> missedTextChats, List<NetDatabaseJournal> missedOtherCalls)
        {
            lock (((ICollection)m_JournalCounters).SyncRoot)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("UpdateJournalCounters [PBX={0}] [AV={1}] [Chat={2}] [Other={3}] {4}", missedPbxCalls.Count, missedAVCalls.Count, missedTextChats.Count, missedOtherCalls.Count, m_Client.ToLogString());
                }


                // Cleared first because Add throws on a key already present.
                m_JournalCounters.Clear();
                m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.PBXCalls, missedPbxCalls.Count);
                m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.AVCalls, missedAVCalls.Count);
                m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.IMTextChats, missedTextChats.Count);
                m_JournalCounters.Add(E_JOURNAL_COUNTER_TYPES.OtherCalls, missedOtherCalls.Count);
            }
        }


        /// <summary>
        /// Asks the server how many entries match the options without fetching them; the out count
        /// is zero on failure.
        /// </summary>
        internal Boolean GetJournalEntriesCount(NetDatabaseJournalFindOptions findOptions,
                                                out Int64 journalEntriesCount,
                                                out ErrorInfo error4User)
        {
            // Same default as GetJournalEntries, applied before the options are converted.
            if (findOptions.lMaxNumEntries <= 0)
            {
                findOptions.lMaxNumEntries = 1000;
            }

            AsnGetJournalEntriesCountArgument argument = new AsnGetJournalEntriesCountArgument(findOptions.GetAsnObject());

		    AsnGetJournalEntriesCountResult result = new AsnGetJournalEntriesCountResult();

            AsnRequestError requestError = new AsnRequestError();

            journalEntriesCount = 0;
            error4User = null;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetJournalEntriesCount {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnGetJournalEntriesCount(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        // The count comes from the ASN.1 integer in the result.
                        journalEntriesCount = result.iCount.mValue;

                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Asks the server to mark every journal entry read; the local missed lists and counters
        /// are not changed here.
        /// </summary>
        internal Boolean MarkAllJournalEntriesAsRead(out ErrorInfo error4User)
        {
            error4User = null;

            AsnMarkAllJournalEntriesAsReadArgument argument = new AsnMarkAllJournalEntriesAsReadArgument();

		    AsnMarkAllJournalEntriesAsReadResult result = new AsnMarkAllJournalEntriesAsReadResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnMarkAllJournalEntriesAsRead {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnMarkAllJournalEntriesAsRead(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Sets or clears the read flag of one entry, identified by its connection ID.
        /// </summary>
        internal Boolean UpdateReadFlag(NetDatabaseJournal journalEntry, Boolean flag, out ErrorInfo error4User)
        {
            error4User = null;

            Asn1UTF8String[] journalIdArray = new Asn1UTF8String[1];
            // The connection ID serves as the journal entry ID in every request and in cache
            // matching.
            journalIdArray[0] = ENetCLRLib.Common.EnsureAsn1String(journalEntry.sConnectionID);

            UTF8StringList journalList = new UTF8StringList(journalIdArray);

            AsnUpdateJournalReadFlagArgument argument = new AsnUpdateJournalReadFlagArgument(journalList, flag);

		    AsnUpdateJournalReadFlagResult result = new AsnUpdateJournalReadFlagResult();

            AsnRequestError requestError = new AsnRequestError();

            Int64 error = 0;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnUpdateJournalReadFlag {0}", m_Client.ToLogString());
            }

            error = m_Connection.protocol.Invoke_asnUpdateJournalReadFlag(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Same request as the single-entry overload but for a list of connection IDs sent in one
        /// call.
        /// </summary>
        internal Boolean UpdateReadFlag(List<string> journalEntryList, Boolean flag, out ErrorInfo error4User)
        {
            error4User = null;


            // The array matches the list in size and order; an empty list sends an empty ID list.
            Asn1UTF8String[] journalIdArray = new Asn1UTF8String[journalEntryList.Count];
            for (int i = 0; i < journalEntryList.Count; i++)
            {
                journalIdArray[i] = ENetCLRLib.Common.EnsureAsn1String(journalEntryList[i]);
            }


            UTF8StringList journalList = new UTF8StringList(journalIdArray);

            AsnUpdateJournalReadFlagArgument argument = new AsnUpdateJournalReadFlagArgument(journalList, flag);

		    AsnUpdateJournalReadFlagResult result = new AsnUpdateJournalReadFlagResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnUpdateJournalReadFlag {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnUpdateJournalReadFlag(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Sets the subject text of one entry, sent as a one-element ID list.
        /// </summary>
        internal Boolean UpdateSubject(String sJournalEntryId, string subject, out ErrorInfo error4User)
        {
            error4User = null;

            Asn1UTF8String[] sJournalEntryIdArray = { ENetCLRLib.Common.EnsureAsn1String(sJournalEntryId) };

            UTF8StringList journalList = new UTF8StringList(sJournalEntryIdArray);

            AsnUpdateJournalSubjectArgument argument = new AsnUpdateJournalSubjectArgument(journalList, subject);

		    AsnUpdateJournalSubjectResult result = new AsnUpdateJournalSubjectResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnUpdateJournalSubject {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnUpdateJournalSubject(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Sets the memo text of one entry, sent as a one-element ID list.
        /// </summary>
        internal Boolean UpdateMemo(String sJournalEntryId, string memoText, out ErrorInfo error4User)
        {
            error4User = null;

            Asn1UTF8String[] sJournalEntryIdArray = { ENetCLRLib.Common.EnsureAsn1String(sJournalEntryId) };

            UTF8StringList journalList = new UTF8StringList(sJournalEntryIdArray);


            AsnUpdateJournalMemoArgument argument = new AsnUpdateJournalMemoArgument(journalList, memoText);

		    AsnUpdateJournalMemoResult result = new AsnUpdateJournalMemoResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnUpdateJournalMemo {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnUpdateJournalMemo(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Updates the remote number and contact stored for one journal entry and its call in a
        /// single request.
        /// </summary>
        internal Boolean UpdateCallAndJournalContactAndNumber(String sJournalEntryId,
                                                              String remoteNumberSC,
                                                              NetDatabaseContact remoteContact,
                                                              out ErrorInfo error4User)
        {
            error4User = null;


            /* Senden */
            AsnNetDatabaseContact contact = remoteContact.GetAsnObject();
            AsnUpdateCallAndJournalContactAndNumberArgument argument = new AsnUpdateCallAndJournalContactAndNumberArgument(
                                                                                ENetCLRLib.Common.EnsureAsn1String(sJournalEntryId),
                                                                                ENetCLRLib.Common.EnsureAsn1String(remoteNumberSC),
                                                                                contact);

            AsnUpdateCallAndJournalContactAndNumberResult result = new AsnUpdateCallAndJournalContactAndNumberResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnUpdateCallAndJournalContactAndNumber {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnUpdateCallAndJournalContactAndNumber(argument, result, requestError, -1);
            
            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Deletes one entry by connection ID; the local missed lists and cache are only changed
        /// when the server's delete notification arrives.
        /// </summary>
        internal Boolean DeleteJournalEntry(String sJournalEntryId, out ErrorInfo error4User)
        {
            error4User = null;

            /* Senden */
            Asn1UTF8String[] sJournalEntryIdArray = { ENetCLRLib.Common.EnsureAsn1String(sJournalEntryId) };

            UTF8StringList journalList = new UTF8StringList(sJournalEntryIdArray);

            AsnDeleteJournalEntriesArgument argument = new AsnDeleteJournalEntriesArgument(journalList);

		    AsnDeleteJournalEntriesResult result = new AsnDeleteJournalEntriesResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnDeleteJournalEntries {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnDeleteJournalEntries(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Deletes several entries in one request, sending their connection IDs in list order.
        /// </summary>
        internal Boolean DeleteJournalEntries(List<NetDatabaseJournal> journalEntries, out ErrorInfo error4User)
        {
            error4User = null;

            /* Senden */
            Asn1UTF8String[] sJournalEntryIdArray = journalEntries.Select(sElement => ENetCLRLib.Common.EnsureAsn1String(sElement.sConnectionID)).ToArray();
            // An empty input list sends an empty ID list.
            UTF8StringList journalList = new UTF8StringList(sJournalEntryIdArray);

            AsnDeleteJournalEntriesArgument argument = new AsnDeleteJournalEntriesArgument(journalList);

		    AsnDeleteJournalEntriesResult result = new AsnDeleteJournalEntriesResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnDeleteJournalEntries {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnDeleteJournalEntries(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Fetches one entry by connection ID; the out entry is null on failure.
        /// </summary>
        internal Boolean GetJournalEntry(String sJournalEntryId, out NetDatabaseJournal journalEntry, out ErrorInfo error4User)
        {
            error4User = null;
            journalEntry = null;


            // The ID is passed as a plain string here, not through EnsureAsn1String as in the
            // other requests.
            AsnJournalEntryGetArgument argument = new AsnJournalEntryGetArgument(sJournalEntryId);

		    AsnJournalEntryGetResult result = new AsnJournalEntryGetResult();

            AsnRequestError requestError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnJournalEntryGet {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnJournalEntryGet(argument, result, requestError, -1);

            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        journalEntry = new NetDatabaseJournal(result.journalEntry);

                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }


        /// <summary>
        /// Fetches the offline journal for up to maxDays; setReadFlag is sent along with the
        /// request.
        /// </summary>
        internal Boolean GetOfflineJournal(Int64 maxDays, Boolean setReadFlag, out List<NetDatabaseJournal> journalEntries, out ErrorInfo error4User)
        {
            error4User = null;


            // Convert.ToInt32 turns true into 1 and false into 0.
            AsnGetOfflineJournalArgument argument = new AsnGetOfflineJournalArgument(maxDays, Convert.ToInt32(setReadFlag));

		    AsnGetOfflineJournalResult result = new AsnGetOfflineJournalResult();

            AsnRequestError requestError = new AsnRequestError();

            journalEntries = null;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetOfflineJournal {0}", m_Client.ToLogString());
            }

            Int64 error = m_Connection.protocol.Invoke_asnGetOfflineJournal(argument, result, requestError, -1);
            
            switch ((E_PROTOCOLERROR)error)
            {
                case E_PROTOCOLERROR.PTCL_NO_ERROR:
                    {
                        journalEntries = new List<NetDatabaseJournal>();

                        // Unlike GetJournalEntries, this result is neither cached nor used for the
                        // missed counters.
                        foreach (AsnNetDatabaseJournal journalEntry in result.journalList.elements)
                        {
                            NetDatabaseJournal databaseJournal = new NetDatabaseJournal(journalEntry);

                            journalEntries.Add(databaseJournal);
                        }

                        return true;
                    }

                case E_PROTOCOLERROR.PTCL_ROSE_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)error, requestError);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }

                default:
                    {
                        error4User = new ErrorInfo(error, error, "ROSE_Error: " + SnaccROSEBase.GetErrorString(error), E_ERRORSOURCE.PRIVATE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                        return false;
                    }
            }
        }
    }
}
