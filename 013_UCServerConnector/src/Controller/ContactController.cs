/*
 * Keeps a per-connection map of opened contacts in step with server notifications, and wraps the
 * open, close and find contact requests of the ASN.1 protocol. OpenContact sends the request,
 * stores each returned Contact under its ID, and may wait for a matching OperationComplete
 * notification before it returns. Notification handlers look up the opened Contact, clone it as a
 * before-image, update the live instance, may queue a before/after pair on the client, and raise
 * ContactChangesEvent. FindContacts and the cache helpers keep search results in the shared cache
 * manager, keyed by user and ETag. The map and the cache are each guarded by their own collection
 * lock.
 */
using ENetASNLibV4;
using Jallavik.Shared.Common;
using NLog;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using UCServerConnector.Caching;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// Built with a Client, and subscribes to protocol notifications at construction; CleanUp
    /// detaches the contact-state handlers and empties the map.
    /// </summary>
    internal class ContactController : ContactControllerBase
    {
        private static readonly Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Live Contact objects keyed by the contact ID reported by the server. Handlers change
        /// these instances in place, and every access locks the dictionary's SyncRoot.
        /// </summary>
        private volatile Dictionary<string, Contact> m_openedContacts;
        /// <summary>
        /// Wait handles of OpenContact calls that are still running, keyed by the completion ID
        /// sent as the CompletedEventID parameter. protocol_OperationComplete signals them.
        /// </summary>
        private volatile Dictionary<string, System.Threading.AutoResetEvent> m_mapOpenCompletions;

        /// <summary>
        /// Raised after a notification has been applied to an opened contact. It is never raised
        /// for a contact that is missing from the map.
        /// </summary>
        public event ContactControllerEvent ContactChangesEvent;

        internal ContactController(Client client): base(client)
        {
            m_openedContacts = new Dictionary<string, Contact>();
            m_mapOpenCompletions = new Dictionary<string, System.Threading.AutoResetEvent>();

            // Handlers are attached here, so notifications can arrive before any contact is
            // opened. The map lookup in each handler drops those notifications.
            GetEvents();
        }

        internal int iOpendContactsCount
        {
            get
            {
                lock (((ICollection)m_openedContacts).SyncRoot)
                {
                    return m_openedContacts.Count;
                }
            }
        }

        /// <summary>
        /// Attaches all seven protocol handlers under the base class lock. A second call attaches
        /// each handler again, because delegates are added to the multicast list without a
        /// duplicate check.
        /// </summary>
        internal void GetEvents()
        {
            lock (_syncroot)
            {
                m_Connection.protocol.ContactAbsentStateChanged += this.protocol_ContactAbsentStateChanged;
                m_Connection.protocol.PresenceStateChanged += this.protocol_PresenceStateChanged;
                m_Connection.protocol.ContactCallInformationChanged += this.protocol_ContactCallInformationChanged;
                m_Connection.protocol.ContactCustomNoteChanged += this.protocol_ContactCustomNoteChanged;
                m_Connection.protocol.ContactPhoneForwardStateChanged += this.protocol_ContactPhoneForwardStateChanged;
                m_Connection.protocol.ContactAppointmentStateChanged += this.protocol_ContactAppointmentStateChanged;
                m_Connection.protocol.OperationComplete += this.protocol_OperationComplete;
            }
        }

        /// <summary>
        /// Detaches the six contact-state handlers attached in GetEvents, empties the opened map,
        /// and then lets the base class finish its own cleanup.
        /// </summary>
        protected internal override void CleanUp()
        {
            m_Connection.protocol.ContactAbsentStateChanged -= new ENetROSEInterfaceROSE.asnContactAbsentStateChanged(this.protocol_ContactAbsentStateChanged);
            m_Connection.protocol.ContactCallInformationChanged -= new ENetROSEInterfaceROSE.asnContactCallInformationChanged(this.protocol_ContactCallInformationChanged);
            m_Connection.protocol.ContactCustomNoteChanged -= new ENetROSEInterfaceROSE.asnContactCustomNoteChanged(this.protocol_ContactCustomNoteChanged);
            m_Connection.protocol.ContactPhoneForwardStateChanged -= new ENetROSEInterfaceROSE.asnContactPhoneForwardStateChanged(this.protocol_ContactPhoneForwardStateChanged);
            m_Connection.protocol.PresenceStateChanged -= new ENetROSEInterfaceROSE.asnPresenceStateChanged(this.protocol_PresenceStateChanged);
            m_Connection.protocol.ContactAppointmentStateChanged -= new ENetROSEInterfaceROSE.asnContactAppointmentStateChanged(this.protocol_ContactAppointmentStateChanged);

            lock (((ICollection)m_openedContacts).SyncRoot)
            {
                m_openedContacts.Clear();
            }

            base.CleanUp();
        }

        /// <summary>
        /// Empties the whole opened map when the given list is non-null and has at least one entry;
        /// the listed IDs are not matched one by one. An exception is logged, not rethrown.
        /// </summary>
        internal void CleanUp(List<string> opendContacts)
        {
            try
            {
                if (opendContacts != null && opendContacts.Count > 0)
                {
                    lock (((ICollection)m_openedContacts).SyncRoot)
                    {
                        m_openedContacts.Clear();
                    }
                }
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Fehler in CleanUpOpenContacts " + m_Client.ToLogString(), ex);
            }
        }

        /// <summary>
        /// Rebuilds an opened contact's appointment list from the notification and copies the
        /// presence state. It always raises UPDATE_APPOINTMENT for an opened contact, but queues a
        /// stored event only when store mode is on and the list differs.
        /// </summary>
        private void protocol_ContactAppointmentStateChanged(object sender, AsnContactAppointmentState argument)
        {
            var notifyAppointmentStateArgument = new ContactAppointmentState(argument);
            string sContactID = notifyAppointmentStateArgument.sContactID;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call protocol_ContactAppointmentStateChanged {0} [ContactID={1}]", m_Client.ToLogString(), sContactID);
            }

            Contact oldContact = GetOpenedContact(sContactID);
            if (oldContact == null)
            {
                return;
            }
            bool bCacheUpdateRequired = false;

            // The clone is the before-image for the stored event, so it must be taken before the
            // live contact is changed.
            Contact clonedOldContact = (Contact)oldContact.Clone();

                List<AppointmentEntry> oldActualAppointments = clonedOldContact.actualAppointments;

                List<AppointmentEntry> newActualAppointments = new List<AppointmentEntry>();

                foreach (AsnAppointmentEntry item in argument.appointmentEntryList.elements)
                {
                    newActualAppointments.Add(new AppointmentEntry(item));
                }

                // Different counts need no further check. Example: two cached entries against
                // three new ones set the flag at once.
                if (oldActualAppointments.Count != newActualAppointments.Count)
                {
                    bCacheUpdateRequired = true;
                }
                else
                {
                    // With equal counts, each cached entry must find an entry with the same
                    // sEntryID for which != reports no difference. The first cached entry without
                    // such a partner sets the flag. Whether != compares content or references
                    // depends on AppointmentEntry.
                    foreach (AppointmentEntry cachedAppointment in oldActualAppointments)
                    {
                        bool bFound = false;

                        foreach (AppointmentEntry newAppointment in newActualAppointments)
                        {
                            if (cachedAppointment.sEntryID == newAppointment.sEntryID)
                            {
                                if (cachedAppointment != newAppointment)
                                {
                                    break;
                                }
                                bFound = true;
                                break;
                            }
                        }

                        if (!bFound)
                        {
                            bCacheUpdateRequired = true;
                            break;
                        }
                    }
                }

                // The live contact is updated whatever the flag says, so readers of the map see
                // the new list even when nothing is stored.
                oldContact.actualAppointments = newActualAppointments;
                oldContact.lPresenceState = notifyAppointmentStateArgument.lPresenceState;

            {{
                if (m_Client._bStoreEvents)
                    {
                        if (bCacheUpdateRequired)
                        {
                            // A clone taken after the update serves as the after-image, paired
                            // with the before-image taken above.
                            Contact newContactToStore = (Contact)oldContact.Clone();
    
                            ContactChangeArgs4Store contactChangeEventArgs4Store = new ContactChangeArgs4Store(
                                ContactChangeEventType.UPDATE_APPOINTMENT,
                                clonedOldContact,
                                newContactToStore);
    
                            m_Client.AddEvent(null, contactChangeEventArgs4Store, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                        }
                    }
                    
                    // The event carries the converted notification, not the contact.
                    OnContactChanges(new
                    ContactChangeArgs(ContactChangeEventType.UPDATE_APPOINTMENT, notifyAppointmentStateArgument));
            }}
        }

        /// <summary>
        /// Applies a forward-state notification to an opened contact and queues a before/after pair
        /// when store mode is on. It always raises UPDATE_PHONEFORWARDSTATE afterwards, and the
        /// result of UpdatePhoneForwardState is not checked.
        /// </summary>
        private void protocol_ContactPhoneForwardStateChanged(object sender, AsnContactPhoneForwardStateChangedArgument argument)
        {
            var notifyLineForwardStateArgument = new NotifyLineForwardStateArgument(argument);
            string sContactID = notifyLineForwardStateArgument.sContactID;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call protocol_ContactPhoneForwardStateChanged {0} [ContactID={1}]", m_Client.ToLogString(), sContactID);
            }

            // Built before the lookup, so it already exists when the method returns early; in that
            // case it is discarded.
            ContactChangeArgs contactChangeEventArgs = new ContactChangeArgs(
               ContactChangeEventType.UPDATE_PHONEFORWARDSTATE,
               notifyLineForwardStateArgument);

            Contact oldContact = GetOpenedContact(sContactID);
            if (oldContact == null)
            {
                return;
            }
            Contact clonedOldContact = (Contact)oldContact.Clone();
            oldContact.UpdatePhoneForwardState(notifyLineForwardStateArgument);

            if (m_Client._bStoreEvents)
            {
                Contact newContactToStore = (Contact)oldContact.Clone();

                ContactChangeArgs4Store contactChangeEventArgs4Store = new ContactChangeArgs4Store(
                    ContactChangeEventType.UPDATE_PHONEFORWARDSTATE,
                    clonedOldContact,
                    newContactToStore);

                m_Client.AddEvent(null, contactChangeEventArgs4Store, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
            }
            OnContactChanges(contactChangeEventArgs);
        }

        /// <summary>
        /// Merges one call record into the matching phone line of an opened contact. A new
        /// connection ID is appended and a known one is replaced in place. The event is raised for
        /// every opened contact, even when no line matches the phone number.
        /// </summary>
        private void protocol_ContactCallInformationChanged(object sender, AsnContactCallInformationChangedArgument argument)
        {
            ContactCallInformationChangedArgument callInformationArg = new ContactCallInformationChangedArgument(argument);
            string sContactID = callInformationArg.sContactID;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call protocol_ContactCallInformationChanged {0} [ContactID={1}]", m_Client.ToLogString(), sContactID);
            }

            ContactChangeArgs contactChangeEventArgs = new ContactChangeArgs(
                ContactChangeEventType.UPDATE_CALLINFORMATION,
                callInformationArg);

            Contact oldContact = GetOpenedContact(sContactID);
            if (oldContact == null)
            {
                return;
            }
            Contact clonedOldContact = (Contact)oldContact.Clone();

            // Presence is copied before the line lookup, so it changes even when the phone line is
            // unknown.
            oldContact.lPresenceState = callInformationArg.lPresenceState;

            // Speichern
            bool isDestroyState = false;
            ContactCallInformation info = null;
            var phoneLines = oldContact.seqPhoneLines;
            // SingleOrDefault throws InvalidOperationException if more than one line has this
            // number. No match means the contact's line list is out of date, which is only logged.
            var phone = phoneLines.SingleOrDefault(c => c.sLinePhoneNumber == callInformationArg.callinfo.sLinePhoneNumber);
            if (phone != null)
            {
                int nPhoneLineIndex = phoneLines.IndexOf(phone);
                var calls = phone.seqCalls;
                // Calls are matched by sConnectionID, and the same SingleOrDefault rule applies to
                // duplicate connection IDs.
                info = calls.SingleOrDefault(c => c.sConnectionID == callInformationArg.callinfo.sConnectionID);
                if (info == null)
                {
                    info = callInformationArg.callinfo;
                    // The notification's own call object is stored, so info and the new list entry
                    // are the same instance.
                    phoneLines[nPhoneLineIndex].seqCalls.Add(info);
                }
                else
                {
                    int nCallInfoIndex = phoneLines[nPhoneLineIndex].seqCalls.IndexOf(info);
                    // Replacing by index keeps the call's position in the line's call list.
                    phoneLines[nPhoneLineIndex].seqCalls[nCallInfoIndex] = callInformationArg.callinfo;
                }
                oldContact.seqPhoneLines = phoneLines;

                // A destroyed call stays in the contact while the stored after-image is cloned. It
                // is removed from the live contact only after the event has been queued.
                if (callInformationArg.callinfo.eCallState == E_CTI_CALLSTATE.callStateDestroyed)
                {
                    isDestroyState = true;
                }

                if (m_Client._bStoreEvents)
                {
                    Contact newContactToStore = (Contact)oldContact.Clone();

                    ContactChangeArgs4Store contactChangeEventArgs4Store = new ContactChangeArgs4Store(
                        ContactChangeEventType.UPDATE_CALLINFORMATION,
                        clonedOldContact,
                        newContactToStore);

                    m_Client.AddEvent(null, contactChangeEventArgs4Store, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                }

                if (isDestroyState)
                {
                    phone.seqCalls.Remove(info);
                    oldContact.seqPhoneLines = phoneLines;
                }
            }
            else if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("Leitungen nicht aktuell für User [{0}] {1} ", oldContact.sContactId, m_Client.ToLogString());
            }

            OnContactChanges(contactChangeEventArgs);
        }

        /// <summary>
        /// Unlike the appointment, forward and call handlers, this one queues and raises only when
        /// UpdateCustomNote reports a change. The queue call is not gated by _bStoreEvents, and the
        /// updated clone is also passed as AddEvent's first argument.
        /// </summary>
        private void protocol_ContactCustomNoteChanged(object sender, AsnCustomNote argument)
        {
            var notifyCustomNoteArgument = new CustomNote(argument);
            string sContactID = notifyCustomNoteArgument.sContactID;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call protocol_ContactCustomNoteChanged {0} [ContactID={1}]", m_Client.ToLogString(), sContactID);
            }

            Contact oldContact = GetOpenedContact(sContactID);
            if (oldContact == null)
            {
                return;
            }

            ContactChangeArgs contactChangeEventArgs = new ContactChangeArgs(
                ContactChangeEventType.UPDATE_CUSTOMNOTE,
                notifyCustomNoteArgument);

            Contact clonedOldContact = (Contact)oldContact.Clone();

            if (oldContact.UpdateCustomNote(notifyCustomNoteArgument))
            {
                Contact newContactToStore = (Contact)oldContact.Clone();

                ContactChangeArgs4Store contactChangeEventArgs4Store = new ContactChangeArgs4Store(
                    ContactChangeEventType.UPDATE_CUSTOMNOTE,
                    clonedOldContact,
                    newContactToStore);

                m_Client.AddEvent(newContactToStore, contactChangeEventArgs4Store, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);

                OnContactChanges(contactChangeEventArgs);
            }
        }

        /// <summary>
        /// Follows the custom-note pattern: when UpdateContactPresenceState returns false, nothing
        /// is queued and no ContactChangesEvent is raised.
        /// </summary>
        private void protocol_PresenceStateChanged(object sender, AsnPresenceState asnArgument)
        {
            PresenceState notifyPresenceStateArgument = new PresenceState(asnArgument);
            string sContactID = notifyPresenceStateArgument.sContactId;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call protocol_PresenceStateChanged {0} [ContactID={1}]", m_Client.ToLogString(), sContactID);
            }

            Contact oldContact = GetOpenedContact(sContactID);
            if(oldContact == null)
            {
                return;
            }

            ContactChangeArgs contactChangeEventArgs = new ContactChangeArgs(
                ContactChangeEventType.UPDATE_PRESENCESTATE,
                notifyPresenceStateArgument);

            // The debug line reads the contact's state before the update, so it logs the
            // transition as old->new.
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("Change PresenceStateChanged for [{0}]: [{1}->{2}] {3}",
                    oldContact.sContactId, oldContact.lPresenceState,
                    notifyPresenceStateArgument.lPresenceState, m_Client.ToLogString());
            }

            Contact clonedOldContact = (Contact)oldContact.Clone();
            if (oldContact.UpdateContactPresenceState(notifyPresenceStateArgument))
            {
                Contact newContactToStore = (Contact)oldContact.Clone();

                ContactChangeArgs4Store contactChangeEventArgs4Store = new ContactChangeArgs4Store(
                    ContactChangeEventType.UPDATE_PRESENCESTATE,
                    clonedOldContact,
                    newContactToStore);

                m_Client.AddEvent(newContactToStore, contactChangeEventArgs4Store, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                OnContactChanges(contactChangeEventArgs);
            }
        }

        /// <summary>
        /// Follows the presence handler's pattern with UpdateContactAbsentState. The event args are
        /// built before the lookup and discarded when the contact is not opened.
        /// </summary>
        private void protocol_ContactAbsentStateChanged(object sender, AsnContactAbsentState argument)
        {
            var notifyAbsentStateArgument = new ContactAbsentState(argument);
            string sContactID = notifyAbsentStateArgument.sContactID;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call protocol_ContactAbsentStateChanged {0} [ContactID={1}]", m_Client.ToLogString(), sContactID);
            }

            ContactChangeArgs contactChangeEventArgs = new ContactChangeArgs(
                ContactChangeEventType.UPDATE_ABSENTSTATE,
                notifyAbsentStateArgument);

            Contact oldContact = GetOpenedContact(sContactID);
            if (oldContact == null)
            {
                return;
            }

            Contact clonedOldContact = (Contact)oldContact.Clone();

            if (oldContact.UpdateContactAbsentState(notifyAbsentStateArgument))
            {
                Contact newContactToStore = (Contact)oldContact.Clone();

                ContactChangeArgs4Store contactChangeEventArgs4Store = new ContactChangeArgs4Store(
                    ContactChangeEventType.UPDATE_ABSENTSTATE,
                    clonedOldContact,
                    newContactToStore);

                m_Client.AddEvent(newContactToStore, contactChangeEventArgs4Store, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                OnContactChanges(contactChangeEventArgs);
            }
        }

        /// <summary>
        /// Signals the OpenContact call waiting on this completion ID. IDs with no registered
        /// handle, including those of calls that have already finished, are ignored. Because this
        /// runs under the map lock, OpenContact cannot remove and dispose the handle between the
        /// lookup and Set.
        /// </summary>
        private void protocol_OperationComplete(object sender, AsnOperationCompleteArgument argument)
        {
            string sCompletionID = ENetCLRLib.Common.Asn1ToString(argument.u8sCompletionID);

            lock (((ICollection)m_mapOpenCompletions).SyncRoot)
            {
                if (m_mapOpenCompletions.ContainsKey(sCompletionID))
                {
                    m_mapOpenCompletions[sCompletionID].Set();
                }
            }
        }

        /// <summary>
        /// Copies the delegate to a local first, so a subscriber removed on another thread between
        /// the null check and the call cannot cause a NullReferenceException. Subscribers run
        /// synchronously on the calling thread.
        /// </summary>
        private void OnContactChanges(ContactChangeArgs e)
        {
            ContactControllerEvent temp = ContactChangesEvent;
            if (temp != null)
            {
                temp(this, e);
            }
        }

        /// <summary>
        /// Searches every cached search result of every user, without using userGuid, and returns
        /// the first contact whose Id matches case-insensitively. When nothing matches, it returns
        /// null and error4User stays null. Each cache item is cast to ContactCacheResult, so an
        /// item of another type throws InvalidCastException.
        /// </summary>
        internal INetDatabaseContact GetContact(Guid userGuid, string contactID, out ErrorInfo error4User)
        {
            lock (((ICollection)m_cacheManager).SyncRoot)
            {
                error4User = null;
                Dictionary<Guid, CacheUserItem> dicCacheUsers = m_cacheManager.GetAllCacheResults();
                foreach (CacheUserItem cacheUserItem in dicCacheUsers.Values)
                {
                    List<CacheManagerResultItem> cacheItems = cacheUserItem.GetCacheItems();
                    foreach (CacheManagerResultItem cacheItem in cacheItems)
                    {
                        ContactCacheResult contactCacheResult = (ContactCacheResult)cacheItem.result;

                        foreach (INetDatabaseContact contact in contactCacheResult.Contacts)
                        {
                            if (contact.Id.Equals(contactID, StringComparison.InvariantCultureIgnoreCase))
                            {
                                return contact;
                            }
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Merges datas into the cached result for userGuid and etag by Id and returns the cached
        /// list itself. Example: a cache of [a, b, c] with incoming [b2, d] becomes [a, b2, c, d],
        /// where b2 takes b's position. With no cached result, a new one is created from datas and
        /// datas is returned.
        /// </summary>
        internal List<INetDatabaseContact> UpdateContactCacheDatas(Guid userGuid, Guid etag, List<INetDatabaseContact> datas)
        {
            lock (((ICollection)m_cacheManager).SyncRoot)
            {
                var ret = new List<INetDatabaseContact>();

                var contactCacheResult = (ContactCacheResult)m_cacheManager.GetCacheResultDatas(userGuid, etag);
                if (contactCacheResult != null)
                {
                    foreach (var contact in datas)
                    {
                        // SingleOrDefault throws if the cache already holds two entries with this
                        // Id. Ids are compared with ==, so case-sensitively, unlike GetContact.
                        var existContact = contactCacheResult.Contacts.SingleOrDefault(c => c.Id == contact.Id);
                        if (existContact == null)
                        {
                            contactCacheResult.Contacts.Add(contact);
                        }
                        else
                        {
                            int index = contactCacheResult.Contacts.IndexOf(existContact);
                            // RemoveAll drops every entry with this Id before the single insert,
                            // so each merged Id ends up with exactly one entry.
                            contactCacheResult.Contacts.RemoveAll(c => c.Id == contact.Id);
                            if (index >= 0)
                            {
                                contactCacheResult.Contacts.Insert(index, contact);
                            }
                            else
                            {
                                contactCacheResult.Contacts.Add(contact);
                            }
                        }
                    }
                    ret = contactCacheResult.Contacts;
                }
                else
                {
                    m_cacheManager.AddOrUpdateCache(userGuid, etag, new ContactCacheResult(datas));
                    ret = datas;
                }
                return ret;
            }
        }

        /// <summary>
        /// Answers from the cache or queries the server. A set newSearch with an empty eTag is
        /// rejected. newSearch false with an eTag returns the cached list or an invalid-ETag error.
        /// Every other combination, including an unset newSearch, sends a server search. On each
        /// failure path the method returns null and sets error4User.
        /// </summary>
        internal List<INetDatabaseContact> FindContacts(
            Guid userGuid,
            string sUsername,
            NetDatabaseFindExtendedOptions netDatabaseFindOptions,
            out ErrorInfo error4User)
        {
            // The cache lock is held across the blocking server call, so other cache users in this
            // controller wait until the search finishes.
            lock (((ICollection)m_cacheManager).SyncRoot)
            {
                List<NetDatabaseContact> findResult = new List<NetDatabaseContact>();
                error4User = null;

                long lRetVal = 0;


                if (netDatabaseFindOptions.newSearch.HasValue &&
                    netDatabaseFindOptions.eTag == Guid.Empty)
                {
                    error4User = new ErrorInfo(
                                -6L,
                                -2015L,
                                "Es wurde kein ETag angebenen.",
                                E_ERRORSOURCE.ERRORSOURCE_CLIENT);

                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return null;
                }
                else if (netDatabaseFindOptions.newSearch == false &&
                    netDatabaseFindOptions.eTag != Guid.Empty)
                {
                    var contactCacheResult = m_cacheManager.GetCacheResultDatas(userGuid, netDatabaseFindOptions.eTag) as ContactCacheResult;
                    if (contactCacheResult != null) {
                        return contactCacheResult.Contacts;
                    }
                    else
                    {
                        error4User = new ErrorInfo(
                                -6L,
                                -2016L,
                                "Der ETag ist ungültig.",
                                E_ERRORSOURCE.ERRORSOURCE_CLIENT);

                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;

                    } 
                }

                var asn1NetDatabaseOptions = netDatabaseFindOptions.GetAsnObject();

                AsnFindContactsArgument paramArgs = new AsnFindContactsArgument(asn1NetDatabaseOptions);
                // The username goes into the request's find options, converted with
                // EnsureAsn1String.
                paramArgs.findOptions.u8sUsername = ENetCLRLib.Common.EnsureAsn1String(sUsername);

                AsnFindContactsResult paramResult = new AsnFindContactsResult();
                AsnRequestError paramError = new AsnRequestError();

                DateTime dtSearchBegin = DateTime.Now;

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("asn1Call Invoke_asnFindContacts: {0}", m_Client.ToLogString());
                }

                // Blocks until the protocol returns a result code, which selects one of the three
                // branches below.
                lRetVal = m_Connection.protocol.Invoke_asnFindContacts(paramArgs, paramResult, paramError, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.PROTOCOLERROR_NOERROR: // Antwort der Anwendung positiv empfangen
                        {
                            DateTime dtSearchEnd = DateTime.Now;

                            TimeSpan timeDiff = dtSearchEnd - dtSearchBegin;

                            string sMessage = string.Format(
                                "Search Result [NetDatabaseContact={0}]  [DBPhoneBook={1}] in {2}ms {3}",
                                paramResult.contactList.elements.Length,
                                paramResult.phonebookList.elements.Length,
                                timeDiff.TotalMilliseconds,
                                m_Client.ToLogString());

                            m_Log.Info(sMessage);

                            // Each element is wrapped with a null first argument.
                            foreach (AsnNetDatabaseContact contaxt in paramResult.contactList.elements)
                            {
                                findResult.Add(new NetDatabaseContact(null, contaxt));
                            }

                            // OrderBy is a stable sort, so sorting by sEntryIDDB and then by
                            // sDisplayName yields display-name order, with equal names kept in
                            // entry-ID order. Example: (B,1), (A,2), (A,1) becomes (A,1), (A,2),
                            // (B,1).
                            if ((netDatabaseFindOptions.bsFlags).HasFlag(E_NETDATABASE_FIND_OPTIONS.ENDBF_SORTBYDISPLAYNAME))
                            {
                                findResult = findResult
                                    .OrderBy(c => c.sEntryIDDB).ToList()
                                    .OrderBy(c => c.sDisplayName).ToList();
                            }

                            // Only new searches are cached, under the caller's eTag and together
                            // with the options. A later call with newSearch false and the same
                            // eTag is then served from this cache.
                            if (netDatabaseFindOptions.newSearch == true && netDatabaseFindOptions.newSearch == true)
                            {
                                m_cacheManager.AddOrUpdateCache(userGuid,
                                    netDatabaseFindOptions.eTag,
                                    new ContactCacheResult(findResult.OfType<INetDatabaseContact>().ToList(), netDatabaseFindOptions));
                            }


                            // The cached list and the returned list are separate List instances
                            // built from the same contacts.
                            return findResult.OfType<INetDatabaseContact>().ToList();
                        }
                    // The server rejected the request, so its detail code and message go into
                    // error4User.
                    case E_PROTOCOLERROR.PROTOCOLERROR_ERRORRESPONSE:
                        {
                            // Antwort der SPS negativ empfangen
                            error4User = new ErrorInfo(
                                lRetVal,
                                paramError.iErrorDetail,
                                paramError.u8sErrorString);

                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            return null;
                        }
                    // Any other code is a protocol-level failure, described by the library's error
                    // string.
                    default:
                        {
                            // Application hat nicht innerhalb der vorgegebenen Zeitspanne geantwortet oder Programmfehler
                            error4User = new ErrorInfo(
                                lRetVal,
                                lRetVal,
                                "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(lRetVal),
                                E_ERRORSOURCE.ERRORSOURCE_PROTOCOL);

                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            return null;
                        }
                }
            }
        }

        #region OpendContacts

        /// <summary>
        /// Returns a new list holding the live instances. Changing them changes the map's contacts,
        /// and handlers may change them concurrently.
        /// </summary>
        internal List<Contact> GetOpenedContacts()
        {
            lock (((ICollection)m_openedContacts).SyncRoot)
            {
                return m_openedContacts.Values.ToList();
            }
        }

        /// <summary>
        /// Returns Clone copies made under the lock, for callers that must not share the live
        /// instances.
        /// </summary>
        internal List<Contact> GetOpenedContactsClone()
        {
            lock (((ICollection)m_openedContacts).SyncRoot)
            {
                return m_openedContacts.Values.Select(loopItem => (Contact)loopItem.Clone()).ToList();
            }
        }

        /// <summary>
        /// Returns the live instance or null; the handlers rely on null to skip contacts that are
        /// not opened. The dictionary uses the default string comparer, so the lookup is
        /// case-sensitive.
        /// </summary>
        internal Contact GetOpenedContact(string contactID)
        {
            lock (((ICollection)m_openedContacts).SyncRoot)
            {
                if (m_openedContacts.ContainsKey(contactID))
                {
                    return m_openedContacts[contactID];
                }
            }
            return null;
        }

        /// <summary>
        /// The clone is made after GetOpenedContact has released the lock.
        /// </summary>
        internal Contact GetOpenedContactClone(string contactID)
        {
            Contact contact = GetOpenedContact(contactID);
            if (contact != null)
            {
                return (Contact)contact.Clone();
            }
            return null;
        } 

        #endregion

        /// <summary>
        /// Opens the given contacts on the server and records them as opened. Returns an empty list
        /// when no ID passes validation, and null with error4User set on a server or protocol
        /// error. Otherwise it returns the Contact objects now held in the map.
        /// </summary>
        internal List<Contact> OpenContact(List<string> seqContactIDs, Com.Garlabex.Asn1.Runtime.Asn1Boolean asnbDontRequestPermissions, Com.Garlabex.Asn1.Runtime.Asn1Boolean asnbOpenOnlyInternalContacts, int nSuspendTimeMilliSec, out ErrorInfo error4User)
        {
            var retVal = new List<Contact>();

            error4User = null;

            var asn1seqContactIDs = new List<AsnContactID>();

            // Duplicates are removed before SIP normalisation, so two different inputs that
            // normalise to the same address are both sent.
            seqContactIDs = seqContactIDs.Distinct().ToList();

             
            for (int i = 0; i < seqContactIDs.Count; i++)
            {
                string sContactID = Jallavik.Shared.Common.SIPManager.GetSIPAddressFromString(seqContactIDs[i]);

                // IDs that are blank, or not SIP addresses after normalisation, are skipped
                // without an error.
                if (string.IsNullOrWhiteSpace(sContactID) || !Jallavik.Shared.Common.SIPManager.IsSIPAddress(sContactID))
                    continue;

                AsnContactID asn1ContactID = new AsnContactID(sContactID);
                asn1seqContactIDs.Add(asn1ContactID);
            }

            if (asn1seqContactIDs.Count <= 0)
            {
                return retVal;
            }

            // A fresh GUID identifies this call. It is sent as the CompletedEventID optional
            // parameter and is also the key of the wait handle.
            var sCompletionID = Guid.NewGuid().ToString();

            var optParms = new OptionalParameters();
            optParms.Add(new OptionalParam("CompletedEventID", sCompletionID));

            AsnOpenContactsArgument paramArgs = new AsnOpenContactsArgument();
            paramArgs.seqContactIDs = new AsnContactIDs(asn1seqContactIDs.ToArray());
            paramArgs.bDontRequestPermissions = asnbDontRequestPermissions;
            paramArgs.bOpenOnlyInternalContacts = asnbOpenOnlyInternalContacts;
            paramArgs.optionalParams = optParms.GetAsnObject();

            AsnOpenContactsResult paramResult = new AsnOpenContactsResult();
            AsnRequestError paramError = new AsnRequestError();

            bool bWaitForCompleted = false;
            bool bCacheUpdateRequired = false;

            // The handle is registered before the request is sent, so an OperationComplete that
            // arrives before Invoke_asnOpenContacts returns is not lost; AutoResetEvent keeps the
            // signal until WaitOne.
            var waitCompletedEvent = new System.Threading.AutoResetEvent(false);
            lock (((ICollection)m_mapOpenCompletions).SyncRoot)
            {
                m_mapOpenCompletions[sCompletionID] = waitCompletedEvent;
            }

            // The map lock is held across the blocking request, so handlers on other threads that
            // look up opened contacts wait until the returned contacts are stored.
            lock (((ICollection)m_openedContacts).SyncRoot)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("asn1Call Invoke_asnOpenContacts: {0} ({1} Contacts)", m_Client.ToLogString(), asn1seqContactIDs.Count);
                }
                long lROSEResult = m_Connection.protocol.Invoke_asnOpenContacts(paramArgs, paramResult, paramError, -1);
                switch ((E_PROTOCOLERROR)lROSEResult)
                {
                    case E_PROTOCOLERROR.PROTOCOLERROR_NOERROR:
                        {
                            if (paramResult.contacts != null)
                            {
                                foreach (AsnContact asnContact in paramResult.contacts.elements)
                                {
                                    var contact = new Contact(asnContact);
                                    retVal.Add(contact);
                                    string strContactID = ENetCLRLib.Common.Asn1ToString(asnContact.u8sContactId);
                                    // Stored under the ID from the server's answer; an existing
                                    // entry with that key is replaced by the new instance.
                                    m_openedContacts[strContactID] = contact;
                                    bCacheUpdateRequired = true;
                                    bWaitForCompleted = true;
                                }
                            }
                        }
                        break;
                    case E_PROTOCOLERROR.PROTOCOLERROR_ERRORRESPONSE:
                        {
                            // Antwort der SPS negativ empfangen
                            error4User = new ErrorInfo(
                                lROSEResult,
                                paramError.iErrorDetail,
                                paramError.u8sErrorString);

                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            retVal = null;
                        }
                        break;
                    default:
                        {
                            // Application hat nicht innerhalb der vorgegebenen Zeitspanne geantwortet oder Programmfehler
                            error4User = new ErrorInfo(
                                lROSEResult,
                                lROSEResult,
                                "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(lROSEResult),
                                E_ERRORSOURCE.ERRORSOURCE_PROTOCOL);

                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            retVal = null;
                        }
                        break;
                }
            }
            

            // Reached only when at least one contact was returned. If the answer echoes this
            // call's completion ID, the method waits up to 10000 ms for OperationComplete and
            // skips the fixed sleep. Otherwise it sleeps for nSuspendTimeMilliSec when that value
            // is positive.
            if (bCacheUpdateRequired)
            {
                var optParams = new OptionalParameters(paramResult.optionalParams);
                string strCompletionID = null;
                if (retVal.Count > 0 && optParams.TryGetParamValue("CompletedEventID", out strCompletionID) && string.Equals(strCompletionID, sCompletionID))
                {
                    bWaitForCompleted = false;
                    waitCompletedEvent.WaitOne(10000);
                }
            }

            if (bWaitForCompleted && nSuspendTimeMilliSec > 0)
            {
                System.Threading.Thread.Sleep(nSuspendTimeMilliSec);
            }

            // Removal happens under the same lock as the Set in protocol_OperationComplete and
            // before the handle is disposed, so a late completion finds no entry rather than a
            // disposed handle.
            lock (((ICollection)m_mapOpenCompletions).SyncRoot)
            {
                m_mapOpenCompletions.Remove(sCompletionID);
            }
            waitCompletedEvent.Dispose();

            return retVal;
        }

        /// <summary>
        /// Closes the given contacts on the server and, on success, removes them from the opened
        /// map. Returns true for an empty list without sending a request, and false with error4User
        /// set on failure.
        /// </summary>
        internal bool CloseContacts(List<string> seqContactIDs, out ErrorInfo error4User)
        {
            error4User = null;

            List<string> sipContactIds = new List<string>();
            foreach (string ContactID in seqContactIDs)
            {
                // Unlike OpenContact, nothing is filtered or de-duplicated here, so each input
                // yields one request entry.
                string contactId = Jallavik.Shared.Common.SIPManager.GetSIPAddressFromString(ContactID);
                sipContactIds.Add(contactId);
            }

            var asn1seqContactIDs = new List<AsnContactID>();

            for (int i = 0; i < sipContactIds.Count; i++)
            {
                var asn1ContactID = new AsnContactID(sipContactIds[i]);
                asn1seqContactIDs.Add(asn1ContactID);
            }

            if (asn1seqContactIDs.Count <= 0)
            {
                return true;
            }

            AsnCloseContactsArgument paramArgs = new AsnCloseContactsArgument();
            paramArgs.seqContactIDs = new AsnContactIDs(asn1seqContactIDs.ToArray());

            AsnCloseContactsResult paramResult = new AsnCloseContactsResult();

            AsnRequestError paramError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnCloseContacts: {0} ({1} Contacts)", m_Client.ToLogString(), asn1seqContactIDs.Count);
            }

            long lROSEResult = m_Connection.protocol.Invoke_asnCloseContacts(paramArgs, paramResult, paramError, -1);

            switch ((E_PROTOCOLERROR)lROSEResult)
            {
                case E_PROTOCOLERROR.PROTOCOLERROR_NOERROR:
                    {
                        lock (((ICollection)m_openedContacts).SyncRoot)
                        {
                            // Removal uses the caller's original strings, matched exactly against
                            // the map keys; IDs not in the map are ignored.
                            foreach (string contactID in seqContactIDs)
                            {
                                if (m_openedContacts.ContainsKey(contactID))
                                {
                                    m_openedContacts.Remove(contactID);
                                }
                            }
                        }

                        return true;
                    }
                case E_PROTOCOLERROR.PROTOCOLERROR_ERRORRESPONSE:
                    {
                        // Antwort der SPS negativ empfangen
                        error4User = new ErrorInfo(
                            lROSEResult,
                            paramError.iErrorDetail,
                            paramError.u8sErrorString);

                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
                default:
                    {
                        // A server result with both a code and a comment is reported as a server
                        // error; otherwise the failure is reported as a protocol error.
                        if (paramResult.iResult != null && paramResult.u8sComment != null)
                        {
                            error4User = new ErrorInfo(
                            lROSEResult,
                            paramResult.iResult.mValue,
                            paramResult.u8sComment.mValue,
                            E_ERRORSOURCE.ERRORSOURCE_SERVER);
                        }
                        else
                        {
                            // Application hat nicht innerhalb der vorgegebenen Zeitspanne geantwortet oder Programmfehler
                            error4User = new ErrorInfo(
                                lROSEResult,
                                lROSEResult,
                                "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(lROSEResult),
                                E_ERRORSOURCE.ERRORSOURCE_PROTOCOL);
                        }
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
            }
        }
    }
}
