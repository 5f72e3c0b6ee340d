using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
    /// <summary>
    /// Manages the entire contact status communication with the server
    /// </summary>
    public class ContactStatus
    {
        /// <summary>
        /// Shared across all instances; only used to log exceptions swallowed in CleanUp and debug
        /// traces of search id and request building.
        /// </summary>
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Event that is triggered whenever a contact status has changed.
        /// </summary>
        public event ContactStatusEvent ContactStatusChangesEvent;

        /// <summary>
        /// Represents the contact status event handler, which can be passed to the class event receiver.
        /// </summary>
        public delegate void ContactStatusEvent(object o, ContactStatusChangeEventArgs e);

        private readonly User m_User;

        //Key: ClientSearchGuid - Value: requested contact ids
        private volatile Dictionary<Guid, List<string>> m_SearchContactStatusEntrys;

        internal ContactStatus(User user)
        {
            m_SearchContactStatusEntrys = new Dictionary<Guid, List<string>>();
            m_User = user;
        }

        /// <summary>
        /// Activates the forwarding of polling changes
        /// </summary>
        public void GetEvents()
        {
            // Each call adds another subscription, so calling this twice forwards every controller
            // event twice. CleanUp removes only one subscription.
            m_User._Client._ContactStatusController.ContactStatusChangesEvent +=
                ContactStatusControllerContactStatusChangesEvent;
        }

        private void ContactStatusControllerContactStatusChangesEvent(object o, ContactStatusChangeEventArgs e)
        {
            // Copying to a local first means a handler that unsubscribes between the null check
            // and the call cannot cause a NullReferenceException.
            var localEvent = ContactStatusChangesEvent;
            // The sender is replaced with this wrapper, so subscribers never see the controller
            // object.
            if (localEvent != null) localEvent(this, e);
        }

        /// <summary>
        /// Exceptions are logged at debug level and swallowed. If an earlier step throws, the later
        /// steps, including clearing the cached ids, are skipped.
        /// </summary>
        internal void CleanUp()
        {
            try
            {
                m_User._Client._ContactStatusController.ContactStatusChangesEvent -=
                    ContactStatusControllerContactStatusChangesEvent;
                m_User._Client._ContactStatusController.CleanUp();
                lock (((ICollection)m_SearchContactStatusEntrys).SyncRoot)
                {
                    m_SearchContactStatusEntrys.Clear();
                }    
            } 
            catch (Exception ex)
            {
                m_Log.DebugException("Exception within CleanUp: " + ex.Message, ex);
            }
            
        }

        /// <summary>
        /// Request a initial status response. Next calls of GetStatusRequest or CloseStatusRequest resets the searchid.
        /// </summary>
        /// <param name="seqContactIDs">List of contactids</param>
        /// <param name="clientSearchGuid">Clientside guid. This entry is used to correlate all following calls to the same clientside entry</param>
        /// <param name="contactsStateList">Output list of results</param>
        /// <param name="bActivateNotify">Activates status cache for all resultentries</param>
        /// <param name="bAddContactIDs">Activates status cache for serverside entries</param>
        /// <returns>Returns status of the initial request</returns>
        public bool GetStatusRequest(List<string> seqContactIDs, Guid clientSearchGuid,
            out List<ContactStatusResultEntry> contactsStateList, bool bActivateNotify = false,
            bool bAddContactIDs = false)
        {
            ErrorInfo err = null;
            // On return from TryGetSearchId this flag is read as "a new search id was created";
            // old ids are merged in below only when it comes back false.
            bool createSearchId = true;

            long searchId;
            var newSearch = m_User._Client._ContactStatusController.TryGetSearchId(clientSearchGuid, out searchId,
                    ref createSearchId);

            // The log text says "created" on the !newSearch branch; the code is kept as it is, so
            // only the branch condition should be relied on.
            if (!newSearch)
            {
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("New searchId created [ClientSearchGuid={0}] [SearchId={1}] {2}", clientSearchGuid, searchId,
                        m_User.ToLogString());
            }

            ContactStatusRequestArgument request = new ContactStatusRequestArgument();
            List<string> requestContactStringEntrys = new List<string>();
            // Row ids are numbered from 0 within one call. Merged server-side ids get the lowest
            // numbers, then the new ids follow.
            long i = 0;

            var itemcount = 0;
            var forceRequest = false;

            lock (((ICollection)m_SearchContactStatusEntrys).SyncRoot)
            {
                bool keyExists = m_SearchContactStatusEntrys.ContainsKey(clientSearchGuid);

                if (keyExists)
                {
                    // Old ids are merged in only when the caller asks for it and the search id was
                    // reused. A newly created id starts from only the ids passed now.
                    if (bAddContactIDs && !createSearchId)
                    {
                        List<string> lserverContactIDs = m_SearchContactStatusEntrys[clientSearchGuid];
                        foreach (var s in lserverContactIDs)
                        {
                            // The list is local and still empty at this point, so this check only
                            // removes duplicates inside the stored list itself.
                            if (!requestContactStringEntrys.Contains(s))
                            {
                                var entry = new ContactStatusRequestEntry();
                                entry.lClientSearchID = searchId;
                                entry.lClientRowID = i++;
                                entry.listSearchParameter = new List<ContactStatusParameter>();
                                entry.listSearchParameter.Add(new ContactStatusParameter(E_CONTACTSTATUSREQUESTTYPE.CONTACTID, s));
                                entry.listDeactivateNotify = new List<int>();
                                entry.bActivateNotify = bActivateNotify;
                                requestContactStringEntrys.Add(s);
                                request.AddEntryToRequestList(entry);
                            }
                        }
                    }
                }

                if (seqContactIDs != null)
                {
                    itemcount = seqContactIDs.Count;
                    for (var j = 0; j < itemcount; j++)
                    {
                        var rawContactID = seqContactIDs[j];
                        // Ids are normalized to SIP form before the duplicate check. Two raw
                        // spellings of one address therefore produce a single entry.
                        var contactID = SIPManager.GetSIPAddressFromString(rawContactID);
                        if (!requestContactStringEntrys.Contains(contactID))
                        {
                            var entry = new ContactStatusRequestEntry();
                            entry.lClientSearchID = searchId;
                            entry.lClientRowID = i++;
                            entry.listSearchParameter = new List<ContactStatusParameter>();
                            entry.listSearchParameter.Add(new ContactStatusParameter(E_CONTACTSTATUSREQUESTTYPE.CONTACTID, contactID));
                            entry.listDeactivateNotify = new List<int>();
                            entry.bActivateNotify = bActivateNotify;
                            requestContactStringEntrys.Add(contactID);
                            request.AddEntryToRequestList(entry);
                            // Set only when at least one passed id was new to this call. Merged
                            // old ids alone never force a server request.
                            forceRequest = true;
                        }
                    }
                }

                // This replaces, not appends: the stored list becomes exactly the ids sent in this
                // call. An empty or null input with no merge leaves an empty list.
                m_SearchContactStatusEntrys[clientSearchGuid] = requestContactStringEntrys;
            }

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("GetStatusRequest add [{0}/{1}] new items. [ClientSearchGuid={2}] [SearchId={3}] [Forced={4}] {5}",
                    requestContactStringEntrys.Count, itemcount, clientSearchGuid, searchId, forceRequest,
                    m_User.ToLogString());

            // If nothing new was added, for example null or empty input, the result comes from the
            // controller cache instead of the server.
            if (forceRequest)
            {
                var success = m_User._Client._ContactStatusController.GetStatusRequest(clientSearchGuid,
                    request, out contactsStateList, out err);
                if (!success)
                {
                    m_User.LastError = err;
                }
                else if (bActivateNotify && m_User._Client._bStoreEvents)
                {
                    foreach (var c in contactsStateList)
                    {
                        ContactStatusChangeEventArgs chev = new ContactStatusChangeEventArgs(c, null, clientSearchGuid, searchId);
                        m_User._Client.AddEvent(null, chev, E_UCEVENTSTORE_ARG_TYPE.ContactStatusChangeEventArgs);
                    }
                }
                // On failure the out list is whatever the controller returned; callers should
                // check the return value before using it.
                return success;
            }
            else
            {
                var success = m_User._Client._ContactStatusController.GetDataFromCache(clientSearchGuid,
                    out contactsStateList, out err);
                if (!success)
                {
                    m_User.LastError = err;
                }
                else if (bActivateNotify && m_User._Client._bStoreEvents)
                {
                    foreach (var c in contactsStateList)
                    {
                        ContactStatusChangeEventArgs chev = new ContactStatusChangeEventArgs(c, null, clientSearchGuid, searchId);
                        m_User._Client.AddEvent(null, chev, E_UCEVENTSTORE_ARG_TYPE.ContactStatusChangeEventArgs);
                    }
                }
                return success;
            }
        }

        /// <summary>
        /// Closes the handling of a previously initialized request.
        /// </summary>
        /// <param name="clientSearchGuid">Clientside guid. This entry is used to correlate all following calls to the same clientside entry</param>
        /// <returns>true if successfully closed.</returns>
        public bool CloseStatusRequest(Guid clientSearchGuid)
        {
            // The local entry is removed even when the server close fails, so the client never
            // keeps ids for a search it has tried to close.
            ErrorInfo err;
            var success = m_User._Client._ContactStatusController.CloseStatusRequest(clientSearchGuid,
                out err);
            if (!success)
            {
                m_User.LastError = err;
            }

            lock (((ICollection)m_SearchContactStatusEntrys).SyncRoot)
            {
                m_SearchContactStatusEntrys.Remove(clientSearchGuid);
            }

            return success;
        }

        /// <summary>
        /// Request a initial status response chained by a searchId from a previous GetStatusRequest call.
        /// </summary>
        /// <param name="clientSearchGuid">Clientside guid. This entry is used to correlate all following calls to the same clientside entry</param>
        /// <param name="contactsStateList">Output list of results</param>
        /// <param name="bActivateNotify">Activates status cache for all resultentries</param>
        /// <returns>Returns status of the initial request</returns>
        public bool GetStatusRequest(Guid clientSearchGuid, out List<ContactStatusResultEntry> contactsStateList, bool bActivateNotify = false)
        {
            contactsStateList = null;
            long searchId;

            var bCreateNew = false;

            // Passing false asks only to look up an existing id. An unknown guid returns false and
            // contactsStateList stays null.
            var success = m_User._Client._ContactStatusController.TryGetSearchId(clientSearchGuid, out searchId, ref bCreateNew);
            if (!success)
                return false;

            var requestContactStringEntrys = new List<string>();
            // An empty list never sets forceRequest and the merge flag defaults to false. This
            // overload therefore reads the cached state and resets the stored id list to empty.
            return GetStatusRequest(requestContactStringEntrys, clientSearchGuid, out contactsStateList, bActivateNotify);
        }

        /// <summary>
        /// Request a initial status response
        /// </summary>
        /// <param name="seqContactIDs">List of contactids</param>
        /// <param name="contactsStateList">Output list of results</param>
        /// <param name="bActivateNotify">Activates status cache for all resultentries</param>
        /// <returns>Returns status of the initial request</returns>
        public bool GetStatusRequest(List<string> seqContactIDs, out List<ContactStatusResultEntry> contactsStateList, bool bActivateNotify = false)
        {
            // A new guid on every call means the search can never be continued or closed through
            // the guid-based overloads.
            var guid = Guid.NewGuid();
            return GetStatusRequest(seqContactIDs, guid, out contactsStateList, bActivateNotify);
        }

        /// <summary>
        /// Force a lifetime update of a contact status search
        /// </summary>
        /// <param name="clientSearchGuid">Clientside guid. This entry is used to correlate all following calls to the same clientside entry</param>
        /// <param name="iSeconds">Expire time of the search - max 3600 (1 hour)</param>
        public void UpdateContactStatusSearchLifetime(Guid clientSearchGuid, int iSeconds)
        {
            // The upper limit of 3600 seconds is not checked here; the value is passed to the
            // controller unchanged.
            m_User._Client._ContactStatusController.UpdateContactStatusSearchLifetime(clientSearchGuid, iSeconds, false);
        }
    }
}
