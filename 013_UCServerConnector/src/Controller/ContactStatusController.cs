/*
 * Tracks contact status searches for one client. Each caller-side search Guid maps to a numeric
 * server search id and has a UTC expiry that callers refresh on every use. GetStatusRequest sends
 * the status request over the ASN.1 protocol and caches the returned entries per client and search
 * Guid. Later pushed result events are matched back to a Guid, applied to the cached entry's
 * presence state, optionally stored on the client, and raised through ContactStatusChangesEvent
 * with old and new entries. CheckObjectDestroy drops expired searches and closes them on the
 * server, and CleanUp closes every mapped server search and disposes the cache.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using ENetASNLibV4;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.Caching;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    internal class ContactStatusController : ControllerBase
    {

        /// <summary>
        /// Raised once per pushed status result that matched a mapped search and a cached contact,
        /// carrying the cached entry before and after the presence update.
        /// </summary>
        internal event ContactStatusControllerEvent ContactStatusChangesEvent;

        /// <summary>
        /// Maps the caller's search Guid to the numeric search id used on the server; the reverse
        /// lookup by value is a linear scan. Every read or write locks this dictionary's
        /// ICollection.SyncRoot.
        /// </summary>
        private volatile Dictionary<Guid, long> m_UcServerSearchIds;
        /// <summary>
        /// UTC expiry per search Guid; CheckObjectDestroy removes and closes entries whose time has
        /// passed, and the remaining count decides whether the controller is still needed.
        /// </summary>
        private volatile Dictionary<Guid, DateTime> m_SearchLifetime; 

        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        #region Constructors

        /// <summary>
        ///     ContactStatusController Constructor
        /// </summary>
        /// <param name="client">UC_Client for Eventing (internal)</param>
        internal ContactStatusController(Client client): base (client)
        {
            // Both maps start empty; within this class server ids are added only by TryGetSearchId
            // with bCreateNew set, and lifetimes only by UpdateContactStatusSearchLifetime.
            m_UcServerSearchIds = new Dictionary<Guid, long>();
            m_SearchLifetime = new Dictionary<Guid, DateTime>();

            // link ASN1 events
            m_Connection.protocol.ContactStatusResultEvent += protocol_ContactStatusResultEvent;
        }

        #endregion //Constructors

        #region Destructors
        
        /// <summary>
        ///     CleanUp Controller
        /// </summary>
        protected internal override void CleanUp()
        {
            // Teardown holds _syncroot so no request, close or cache update of this controller
            // runs at the same time; the protocol handler is detached first so later raises of the
            // result event no longer reach this controller.
            lock (_syncroot)
            {
                // unlink ASN1 events
                m_Connection.protocol.ContactStatusResultEvent -= protocol_ContactStatusResultEvent;

                // Every mapped server search is closed on the server; failures are only logged at
                // debug level and do not stop the loop, and the mapping itself is left as it is.
                lock (((ICollection)m_UcServerSearchIds).SyncRoot)
                {
                    foreach (var _ in m_UcServerSearchIds)
                    {
                        ErrorInfo err;
                        if (!CloseStatusRequestASN1(_.Value, out err)) if (m_Log.IsDebugEnabled) m_Log.Debug("Error Closing StatusRequest [{0}/{1}] {2} {3}", _.Key, _.Value, err.GetError4Log(), m_Client.ToLogString());                        
                    }
                }
                // The cache is disposed under its own SyncRoot, after all server searches have
                // been closed, so disposal cannot overlap another holder of that lock.
                if (m_cacheManager != null)
                {
                    lock (((ICollection)m_cacheManager).SyncRoot)
                    {
                        m_cacheManager.Dispose();
                    }
                }

                // Base cleanup runs last, still inside _syncroot.
                base.CleanUp();
            }
        }

        /// <summary>
        /// Expires searches and reports whether none remain. Under the lifetime lock every Guid
        /// whose expiry is at or before now is collected and removed and the remaining count is
        /// read; the server closes run afterwards, outside that lock. For example two searches with
        /// one expired leave a count of 1 and the method returns false.
        /// </summary>
        internal bool CheckObjectDestroy()
        {
            int searches = 0;

            List<Guid> toUnregister = new List<Guid>();
            lock (((ICollection)m_SearchLifetime).SyncRoot)
            {
                foreach (var id in m_SearchLifetime)
                {                    
                    // An expiry equal to the current time counts as expired; each comparison reads
                    // DateTime.UtcNow again.
                    if(id.Value <= DateTime.UtcNow)
                        toUnregister.Add(id.Key);                    
                }

                foreach (var r in toUnregister)
                {
                    m_SearchLifetime.Remove(r);
                }

                searches = m_SearchLifetime.Count;
            }

            // CloseStatusRequest treats a Guid with no server id as already closed, so searches
            // that never got one expire without a server call; a failed close is only logged and
            // the lifetime entry stays removed.
            foreach (var uns in toUnregister)
            {
                ErrorInfo err = null;

                if (!CloseStatusRequest(uns, out err))
                {
                    if (m_Log.IsDebugEnabled) m_Log.Debug("Error while closing statusreqest({0}): {1} {2}", uns.ToString(), err, m_Client.ToLogString());
                }
            }

            return searches <= 0;
        }
        #endregion

        #region ASN1


        /// <summary>
        /// Do StatusRequest at Server via ASN1
        /// </summary>
        /// <param name="contactStatusRequestArgument">Contact Status Request Argument</param>        
        /// <param name="requestResultList">Contact Status Request Result List</param>
        /// <param name="error4User">ErrorInfo for MappingCenter (could be null)</param>
        /// <returns></returns>
        private bool GetStatusRequestASN1(ContactStatusRequestArgument contactStatusRequestArgument, out ContactStatusRequestResult requestResultList, out ErrorInfo error4User)
        {
            // Both outputs start null, so a failure leaves a null result and a success leaves a
            // null error.
            requestResultList = null;
            error4User = null;

            AsnContactStatusRequestArgument asn1Argument = contactStatusRequestArgument.GetAsnObject();
            AsnContactStatusRequestResult asn1Result = new AsnContactStatusRequestResult();
            AsnRequestError asn1Error = new AsnRequestError();

            if (m_Log.IsDebugEnabled) m_Log.Debug("asn1Call Invoke_asnContactStatusRequest {0}", m_Client.ToLogString());
            long errorCode = m_Connection.protocol.Invoke_asnContactStatusRequest(asn1Argument, asn1Result, asn1Error);
            // Three outcomes: a provider reject turns the server-filled request error into the
            // ErrorInfo; no error wraps the filled result and returns true; any other code is
            // treated as a ROSE error whose text comes from SnaccROSEBase.GetErrorString. Both
            // failure branches log at error level and return false.
            if (errorCode == (long)E_PROTOCOLERROR.PROTOCOLERROR_asnRejectProvider)
            {
                error4User = new ErrorInfo((E_PROTOCOLERROR)errorCode, asn1Error);
                m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
            }
            else if (errorCode == (long)E_PROTOCOLERROR.PROTOCOLERROR_NOERROR)            
            {
                requestResultList = new ContactStatusRequestResult(asn1Result);
                return true;
            }
            else
            {
                error4User = new ErrorInfo(errorCode, errorCode, "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(errorCode), E_ERRORSOURCE.E_ERRORSOURCE_ROSE);
                m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
            }
            return false;
        }

        /// <summary>
        /// Close StatusRequest at Server via ASN1
        /// </summary>
        /// <param name="lClientSearchId">SearchID</param>
        /// <param name="error4User">ErrorInfo for MappingCenter (could be null)</param>
        /// <returns></returns>
        private bool CloseStatusRequestASN1(long lClientSearchId, out ErrorInfo error4User)
        {            
            // Negative ids, including the -1 used elsewhere for no id, fail at once with an
            // internal general error and no server call is made.
            if (lClientSearchId < 0)
            {
                var sErrorMessage = $"SearchId unknown [SearchID={lClientSearchId}] {m_Client.ToLogString()}";
                error4User = new ErrorInfo(-1, (long)E_FATAL.E_FATAL_GENERAL_ERROR, sErrorMessage, E_ERRORSOURCE.E_ERRORSOURCE_INTERNAL);
                return false;
            }

            error4User = null;

            // Same three-way result handling as GetStatusRequestASN1; on success nothing from the
            // close result is read.
            AsnContactSearchCloseArgument asn1Argument = new AsnContactSearchCloseArgument(lClientSearchId);
            AsnContactSearchCloseResult asn1Result = new AsnContactSearchCloseResult();
            AsnRequestError asn1Error = new AsnRequestError();

            if (m_Log.IsDebugEnabled) m_Log.Debug("asn1Call Invoke_asnContactSearchClose [SearchID={0}] {1}", lClientSearchId, m_Client.ToLogString());
            long errorCode = m_Connection.protocol.Invoke_asnContactSearchClose(asn1Argument, asn1Result, asn1Error);

            if (errorCode == (long)E_PROTOCOLERROR.PROTOCOLERROR_asnRejectProvider)
            {
                error4User = new ErrorInfo((E_PROTOCOLERROR)errorCode, asn1Error);
                m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
            }
            else if (errorCode == (long)E_PROTOCOLERROR.PROTOCOLERROR_NOERROR)
            {                
                return true;
            }
            else
            {
                error4User = new ErrorInfo(errorCode, errorCode, "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(errorCode), E_ERRORSOURCE.E_ERRORSOURCE_ROSE);
                m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
            }
            return false;
        }

        #endregion

        #region Events

        /// <summary>
        ///     asn1 - Callback for Contact Status Results
        /// </summary>
        /// <param name="sender">m_ClientConnection</param>
        /// <param name="argument">ContactStatus Result from asn1</param>
        private void protocol_ContactStatusResultEvent(object sender, AsnContactStatusResultEntry argument)
        {
            // Handles a result pushed by the server for an open search. The server search id is
            // mapped back to a search Guid; when none is mapped, or the cache holds no matching
            // contact, the server search is closed and the event is dropped.
            ContactStatusResultEntry entry = new ContactStatusResultEntry(argument);
            long lClientSearchID = entry.lClientSearchID;            

            Guid userSearchId;
            if (!TryGetSearchId(lClientSearchID, out userSearchId))
            {
                //Ignore ...
                if (m_Log.IsDebugEnabled) m_Log.Debug("protocol_ContactStatusResultEvent will be ignored! [SearchId={0}] [ContactId={1}] {2}", lClientSearchID, entry.sContactID, m_Client.ToLogString());

                ErrorInfo error;
                // Close failures here are logged as warnings; error is non-null on every false
                // return of CloseStatusRequestASN1.
                if (!CloseStatusRequestASN1(lClientSearchID, out error))
                    m_Log.Warn("protocol_ContactStatusResultEvent Error at CloseStatusRequestASN1(1) [SearchId={0}] [ContactId={1}] {2} {3}", lClientSearchID, entry.sContactID, error.GetError4Log(), m_Client.ToLogString());                
                return;
            }

            ContactStatusResultEntry oldEntry = null;
            if (!UpdateCachedSearchResultsState(entry, userSearchId, out oldEntry))
            {
                if (m_Log.IsDebugEnabled) m_Log.Debug("UpdateCachedSearchResultsState failed! [SearchId={0}] [ContactId={1}] {2}", lClientSearchID, entry.sContactID, m_Client.ToLogString());

                ErrorInfo error;
                if (!CloseStatusRequestASN1(lClientSearchID, out error))
                    m_Log.Warn("protocol_ContactStatusResultEvent Error at CloseStatusRequestASN1(2) [SearchId={0}] [ContactId={1}] {2} {3}", lClientSearchID, entry.sContactID, error.GetError4Log(), m_Client.ToLogString());
                return;           
            }


            // The args carry the updated entry, the clone taken before the update (never null on
            // this path), the search Guid and the server id.
            ContactStatusChangeEventArgs evt = new ContactStatusChangeEventArgs(entry, oldEntry, userSearchId, lClientSearchID);
            // When the client stores events, the same args are queued there before subscribers
            // run.
            if(m_Client._bStoreEvents) m_Client.AddEvent(null, evt, E_UCEVENTSTORE_ARG_TYPE.ContactStatusChangeEventArgs);
            OnContactStatusChanges(evt);
        }

        private void OnContactStatusChanges(ContactStatusChangeEventArgs e)
        {
            // Copying the delegate first means an unsubscribe between the null check and the call
            // cannot lead to invoking null.
            ContactStatusControllerEvent handler = ContactStatusChangesEvent;
            if (handler != null) handler(this, e);
        }

        #endregion //Events
        #region Methods

        #region ASN1Calls

        /// <summary>
        /// Do Contact Status Request (Call ASN1 for StatusRequest)
        /// </summary>
        /// <param name="userSearchId">ClientSearchGUID</param>
        /// <param name="contactStatusRequestArgument">Argument for ContactStatusRequest (ASN1)</param>
        /// <param name="entryList">OUT: Result entries, if success</param>        
        /// <param name="error4User">OUT: ErrorInfo in Case that something went wrong, else null</param>        
        /// <returns>True on Success</returns>
        internal bool GetStatusRequest(Guid userSearchId, ContactStatusRequestArgument contactStatusRequestArgument, out List<ContactStatusResultEntry> entryList, out ErrorInfo error4User)
        {
            // The lifetime is refreshed before the server call, with the default timeout and
            // creating the entry when missing, so even a failed request leaves a lifetime that
            // CheckObjectDestroy will later expire.
            UpdateContactStatusSearchLifetime(userSearchId, 0);
            
            // Holding _syncroot serializes server requests and cache writes with closes, pushed
            // updates and teardown.
            lock (_syncroot)
            {
                entryList = null;
                ContactStatusRequestResult requestResultList;
                if (!GetStatusRequestASN1(contactStatusRequestArgument, out requestResultList, out error4User))
                {
                    return false;
                }

                //Dont't set ClientSearchID, if after some time no other user contacts client
                // the ClientSearchID could be destroyed, but if we save the ID, then we would
                // neven destroy it ... so last client-action should destroy the clientsearchid
                ContactStatusRequestCacheResult cacheResult = new ContactStatusRequestCacheResult(requestResultList);
                // The result is stored under the client id and search Guid; pushed updates and
                // GetDataFromCache later read it from there.
                lock (((ICollection)m_cacheManager).SyncRoot)
                {
                    m_cacheManager.AddOrUpdateCache(m_Client.ID, userSearchId, cacheResult);
                }


                // The caller receives a new list built with ToList, so adding or removing items in
                // it does not change the cached collection.
                entryList = requestResultList.ContactStatusResultEntries.ToList();
                return true;
            }
        }

        /// <summary>
        /// Do Close-Contact Status Request (Call ASN1 for CloseSearchRequest)
        /// </summary>
        /// <param name="userSearchId">ClientSearchGUID</param>
        /// <param name="error4User">OUT: ErrorInfo for Mappingcenter</param>
        /// <returns>True on Success</returns>
        internal bool CloseStatusRequest(Guid userSearchId, out ErrorInfo error4User)
        {
            // bCreateNew stays false, so the lookup never allocates a server id for an unmapped
            // Guid.
            long lClientSearchID = -1;
            bool bCreateNew = false;
            error4User = null;

            // A Guid without a server id counts as closed and returns true with no error, letting
            // CheckObjectDestroy expire searches that never reached the server.
            if (!TryGetSearchId(userSearchId, out lClientSearchID, ref bCreateNew))
            {
                m_Log.Debug("ClientSearchGUID is unknown [ClientId={0}] [SearchID={1}] {2}", lClientSearchID, userSearchId, m_Client.ToLogString());
                //Allow destroy of clientsearchid if not was used
                return true;
            }

            lock (_syncroot)
            {
                // Only after the server confirms the close are the id mapping and the cached
                // result dropped; on failure both stay and false is returned with the server
                // error.
                if (CloseStatusRequestASN1(lClientSearchID, out error4User))
                {
                    lock (((ICollection)m_UcServerSearchIds).SyncRoot)
                    {
                        m_UcServerSearchIds.Remove(userSearchId);
                    }

                    lock (((ICollection)m_cacheManager).SyncRoot)
                    {
                        m_cacheManager.RemoveCacheDatas(m_Client.ID, userSearchId);
                    }
                    return true;
                }
            }

            return false;
        }


        #endregion //ASN1Calls

        #region CacheOperations

        /// <summary>
        /// Get DataFromCache (Cachemiss?)
        /// </summary>
        /// <param name="userSearchId">ClientSearchGUID</param>
        /// <param name="entryList">OUT: Result entries, if success</param>        
        /// <param name="error4User">OUT: ErrorInfo in Case that something went wrong, else null</param>        
        /// <returns>True on Success</returns>
        internal bool GetDataFromCache(Guid userSearchId, out List<ContactStatusResultEntry> entryList, out ErrorInfo error4User)
        {
            // Reading from the cache also counts as use and pushes the search's expiry forward by
            // the default timeout.
            UpdateContactStatusSearchLifetime(userSearchId, 0);

            ContactStatusRequestCacheResult cacheResult;

            lock (((ICollection)m_cacheManager).SyncRoot)
            {
                entryList = null;
                error4User = null;

                // A cache miss and an entry of another result type both give null here and produce
                // an internal general error.
                cacheResult = m_cacheManager.GetCacheResultDatas(m_Client.ID, userSearchId) as ContactStatusRequestCacheResult;
                if (cacheResult == null)
                {
                    var sError = $"Event for ContactID without GuidClientSearch [SearchID={m_Client.ID}/{userSearchId}] - nothing to do {m_Client.ToLogString()}";
                    m_Log.Warn(sError);
                    error4User = new ErrorInfo(-1, (long)E_FATAL.E_FATAL_GENERAL_ERROR, sError, E_ERRORSOURCE.E_ERRORSOURCE_INTERNAL);
                    return false;
                }

                entryList = cacheResult.ContactStatusRequestResult.ContactStatusResultEntries.ToList();
                return true;
            }
        }       

        #endregion CacheOperations

        #region Helpers

        /// <summary>
        /// Check if SearchID has allread a GuidClientSearch?
        /// </summary>
        /// <param name="lClientSearchID">SearchID</param>
        /// <returns>true if exists</returns>
        internal bool HasClientSearchId(long lClientSearchID)
        {
            // Linear scan of the mapped server ids.
            lock (((ICollection)m_UcServerSearchIds).SyncRoot)
            {
                return m_UcServerSearchIds.ContainsValue(lClientSearchID);
            }
        }

        /// <summary>
        /// Check if a SearchID has a GuidClientSearch
        /// </summary>
        /// <param name="lSearchID">SearchId (from Server)</param>
        /// <param name="userSearchGuid">OUT: ClientSearchGUID</param>
        /// <returns>true if exists</returns>                
        internal bool TryGetSearchId(long lSearchID, out Guid userSearchGuid)
        {
            userSearchGuid = Guid.Empty;

            lock (((ICollection)m_UcServerSearchIds).SyncRoot)
            {
                if (m_UcServerSearchIds.ContainsValue(lSearchID))
                {
                    // SingleOrDefault throws when two Guids map to the same server id, so the map
                    // is expected to hold each server id once.
                    userSearchGuid = m_UcServerSearchIds.SingleOrDefault(x => x.Value == lSearchID).Key;
                }

                // A match whose key is Guid.Empty is reported as not found.
                return userSearchGuid != Guid.Empty;
            }
        }

        /// <summary>
        /// Check if a ClientSearchGUID has a SearchId, also create a new if true
        /// </summary>
        /// <param name="userSearchGuid">ClientSearchGuid</param>
        /// <param name="lSearchID">OUT: SearchID</param>
        /// <param name="bCreateNew">IN/OUT: true to create new SearchID if not exists</param>
        /// <returns>true if exists</returns>
        internal bool TryGetSearchId(Guid userSearchGuid, out long lSearchID, ref bool bCreateNew)
        {
            // -1 is both the not-found result and the floor from which new ids are allocated.
            lSearchID = -1;
            bool bExists = false;

            lock (((ICollection)m_UcServerSearchIds).SyncRoot)
            {
                if (m_UcServerSearchIds.ContainsKey(userSearchGuid))
                {
                    // A stored value of -1 counts as missing.
                    lSearchID = m_UcServerSearchIds.SingleOrDefault(x => x.Key == userSearchGuid).Value;
                    bExists = lSearchID != -1;
                }
                if (!bExists)
                {
                    if (bCreateNew)
                    {
                        // A new id is one above the largest mapped id: mapped ids 3 and 7 give 8,
                        // and an empty map gives 0 because the scan starts from -1. An id removed
                        // by CloseStatusRequest is handed out again if it was the largest.
                        foreach (var ClientSearchIDPair in m_UcServerSearchIds)
                        {
                            if (lSearchID < ClientSearchIDPair.Value) lSearchID = ClientSearchIDPair.Value;
                        }
                        // The return value reports only a pre-existing id; a caller that asked for
                        // creation gets false with lSearchID set to the new id.
                        lSearchID++;

                        m_UcServerSearchIds.Add(userSearchGuid, lSearchID);
                        bCreateNew = true;
                    }
                }

                return bExists;
            }
        }


        /// <summary>
        /// Update CachedInformations of Status for Contact
        /// </summary>
        /// <param name="newEntry">New Status for Contact</param>
        /// <param name="guidClientSearch">ClientSearchGUID</param>
        /// <param name="oldEntryOUT">OUT: Old Cached Informations</param>
        /// <returns>True on Update, else false</returns>
        private bool UpdateCachedSearchResultsState(ContactStatusResultEntry newEntry, Guid guidClientSearch, out ContactStatusResultEntry oldEntryOUT)
        {
            // _syncroot is taken before the cache lock, the same order as in the other methods, so
            // lookup and update are atomic against requests and closes.
            lock (_syncroot)
            {
                oldEntryOUT = null;
                if (newEntry == null) return false;

                long lClientSearchID = newEntry.lClientSearchID;
                // The contact id is lower-cased and the match is case-insensitive as well, so
                // 'ABC' in the event matches 'abc' in the cache.
                string contactId = newEntry.sContactID.ToLower();
                bool bIsSuccessful = false;
                lock (((ICollection)m_cacheManager).SyncRoot)
                {
                    ContactStatusRequestCacheResult cachedDatas = m_cacheManager.GetCacheResultDatas(m_Client.ID, guidClientSearch) as ContactStatusRequestCacheResult;

                    if (cachedDatas == null)
                    {
                        m_Log.Warn("Event for ContactID without GuidClientSearch [SearchID={0}/{1}] - nothing to do {2}", m_Client.ID, guidClientSearch, m_Client.ToLogString());
                        return false;
                    }

                    var resultList = cachedDatas.ContactStatusRequestResult.ContactStatusResultEntries;
                    for (int i = 0; i < resultList.Count; i++)
                    {
                        var _ = resultList[i];
                        // An entry matches only when both its server search id and its contact id
                        // match; the first match wins.
                        if ((_.lClientSearchID == lClientSearchID) && _.sContactID.Equals(contactId, StringComparison.InvariantCultureIgnoreCase))
                        {
                            // The clone is taken before the write so the event can report the
                            // previous state; only lPresenceState is taken from the new entry, the
                            // cached entry's other fields are kept.
                            oldEntryOUT = (ContactStatusResultEntry) _.Clone();
                            _.lPresenceState = newEntry.lPresenceState;
                            bIsSuccessful = true;
                            break;
                        }
                    }

                    // No matching contact logs a warning and returns false, which makes the event
                    // handler close the server search.
                    if (!bIsSuccessful)
                    {
                        m_Log.Warn("Event for ContactID not in cache [SearchID={0}/{1}] [ContactID={2}] - nothing to do {3}", m_Client.ID, guidClientSearch, contactId, m_Client.ToLogString());
                        return false;
                    }
                }
                return bIsSuccessful;
            }
        }

        internal void UpdateContactStatusSearchLifetime(Guid userSearchId, int iSeconds = 0, bool bForceCreateNew = true)
        {
            // Zero or negative seconds fall back to Common.iDefaultClientEventSessionTimeoutSec; a
            // value of 30 sets the expiry to now plus 30 seconds.
            if (iSeconds <= 0) iSeconds = Common.iDefaultClientEventSessionTimeoutSec;

            lock (((ICollection)m_cacheManager).SyncRoot)
            {
                // The cache lifetime is extended for the whole client id, not only for this
                // search.
                m_cacheManager.UpdateCacheLifetime(m_Client.ID, iSeconds);
            }

            DateTime dtLifeTime = DateTime.UtcNow;
            dtLifeTime = dtLifeTime.AddSeconds(iSeconds);

            lock (((ICollection)m_SearchLifetime).SyncRoot)
            {
                // An existing expiry is replaced by now plus the timeout, not added to; with
                // bForceCreateNew false an unknown Guid gets no lifetime and so is never expired
                // by CheckObjectDestroy.
                if (m_SearchLifetime.ContainsKey(userSearchId))
                {
                    m_SearchLifetime[userSearchId] = dtLifeTime;
                }
                else if (bForceCreateNew)
                {
                    m_SearchLifetime.Add(userSearchId, dtLifeTime);
                }
            }

            if (m_Log.IsDebugEnabled) m_Log.Debug("UpdateContactStatusSearchLifetime [SearchId={0}] [AdditionalTime={1}sec] {2}", userSearchId, iSeconds, m_Client.ToLogString());
        }

        /// <summary>
        /// Returns a snapshot of all mapped server ids taken under the lock; later changes to the
        /// map do not affect the returned list.
        /// </summary>
        internal List<long> GetAllSearchIDs()
        {
            List<long> liList = new List<long>();
            lock (((ICollection)m_UcServerSearchIds).SyncRoot)
            {
                foreach (var item in m_UcServerSearchIds)
                {
                    liList.Add(item.Value);
                }
            }

            return liList;
        }
        #endregion //Helpers

        #endregion //Methods
    }
}
