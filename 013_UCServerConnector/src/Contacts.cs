using System;
using System.Collections.Generic;

using NLog;

using UCServerConnector.Controller;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;
using Com.Garlabex.Asn1.Runtime;

using UCServerConnector.Eventing;
using Jallavik.Shared.Common;

namespace UCServerConnector
{
    /// <summary>
    /// Contacts
    /// </summary>
    public class Contacts
    {
        /// <summary>
        /// Wraps the contact controller for one user. It keeps the set of contact addresses this
        /// user opened and forwards change events only for those contacts.
        /// </summary>
        public delegate void ContactEvent(object o, ContactChangeArgs e);
        public event ContactEvent ContactChangesEvent;
        private FilterEvents<ContactChangeEventType> m_filterEvents = null;
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();
        private readonly User m_User;
        /// <summary>
        /// This list is the per-user record of open contacts. It is read and changed under its
        /// ICollection.SyncRoot lock in Open and Close.
        /// </summary>
        private List<string> m_opendContactsAddresses = new List<string>();

        internal Contacts(User user)
        {
            m_User = user;
        }

        /// <summary>
        /// Registers for contact change events of the controller
        /// </summary>
        public void GetEvents()
        {
            // The filter is created here, so EventFilter returns null until GetEvents has been
            // called. The handler below also relies on it being non-null.
            m_filterEvents = new FilterEvents<ContactChangeEventType>();

            m_User._Client._ContactController.ContactChangesEvent += ContactControllerContactChangesEvent;
        }

        /// <summary>
        /// CleanUp
        /// </summary>
        internal void CleanUp()
        {
            // bug 47569
            try
            {
                // Unsubscribe first, so no more events reach this object while the cleanup runs.
                m_User._Client._ContactController.ContactChangesEvent -= ContactControllerContactChangesEvent;
            
                // remove all dependencies to registered gui elements
                if (m_filterEvents != null) m_filterEvents.Clear();

                // While logged in, the controller closes only the addresses this user opened. In
                // any other state than logged in or logged out, no contact is closed.
                if (m_User._Client.eConnectionStatus == E_STATUSTYP.ST_LOGGEDIN)
                {
                    // close all contacts that are opened by this user only
                    m_User._Client._ContactController.CleanUp(m_opendContactsAddresses);
                }
                else if (m_User._Client.eConnectionStatus == E_STATUSTYP.ST_LOGGEDOUT)
                {
                    // Close removes addresses from m_opendContactsAddresses when it succeeds. It
                    // gets its own list as the argument, but it copies the ids first, so it never
                    // changes the list it is looping over.
                    Close(m_opendContactsAddresses);
                }
            }
            catch (Exception exception)
            {
                m_Log.ErrorException("Contact CleanUp " + m_User.ToLogString(), exception);
            }
        }

        /// <summary>
        /// event filter
        /// </summary>
        public FilterEvents<ContactChangeEventType> EventFilter
        {
            get
            {
                return m_filterEvents;
            }        
        }

        #region Handler + Raiser for unmanaged events
        // ==========================================================================
        /// <summary>
        /// handler for controller event
        /// - ignores filtered event types
        /// - forwards updates of contacts opened by this user
        /// </summary>
        /// <param name="e"></param>
        private void ContactControllerContactChangesEvent(object o, ContactChangeArgs e)
        {
            // Event types in the filter are dropped before anything else is done.
            if (m_filterEvents.Contains(e.EventType)) return;

            // Only the listed event types carry a contact id. Other types, or a payload of an
            // unexpected type, leave the id empty, and the event is then not forwarded.
            string sContactId = string.Empty;
            switch (e.EventType)
            {
                case ContactChangeEventType.UPDATE_PRESENCESTATE:
                    PresenceState ps = e.newValue as Model.PresenceState;
                    if (ps != null) sContactId = ps.sContactId;
                    break;

                case ContactChangeEventType.UPDATE_ABSENTSTATE:
                    ContactAbsentState s1 = e.newValue as Model.ContactAbsentState;
                    if (s1 != null) sContactId = s1.sContactID;
                    break;

                case ContactChangeEventType.UPDATE_CUSTOMNOTE:
                    CustomNote s2 = e.newValue as Model.CustomNote;
                    if (s2 != null) sContactId = s2.sContactID;
                    break;

                case ContactChangeEventType.UPDATE_CALLINFORMATION:
                    ContactCallInformationChangedArgument s3 = e.newValue as Model.ContactCallInformationChangedArgument;
                    if (s3 != null) sContactId = s3.sContactID;
                    break;

                case ContactChangeEventType.UPDATE_APPOINTMENT:
                    ContactAppointmentState s4 = e.newValue as Model.ContactAppointmentState;
                    if (s4 != null) sContactId = s4.sContactID;
                    break;

                default:
                    break;
            }

            // This list is read here without the SyncRoot lock that Open and Close hold.
            if (!string.IsNullOrEmpty(sContactId) && m_opendContactsAddresses.Contains(sContactId))
            {
                OnContactChangesEvent(e);
            }
        }

        private void OnContactChangesEvent(ContactChangeArgs e)
        {
            try
            {
                // Exceptions thrown by subscribers are logged and not passed on, so one failing
                // listener cannot break the controller's event dispatch.
                if (ContactChangesEvent != null) ContactChangesEvent(this, e);
            }
            catch (Exception exception)
            {
                m_Log.ErrorException("Exception within OnContactChangesEvent " + m_User.ToLogString(), exception); 
            }
        }
        #endregion

        /// <summary>
        /// Returns a contact from the search cache.
        /// </summary>
        /// <param name="contactID">contact adress</param>
        /// <returns></returns>
        public INetDatabaseContact GetContactFromSearchCache(string contactID)
        {
            INetDatabaseContact aContact = null;

            try
            {
                ErrorInfo outInfo = null;

                // A null result means failure, and the controller's error is then copied to
                // LastError. Exceptions are logged and also give null.
                aContact = m_User._Client._ContactController.GetContact(m_User.Id, contactID, out outInfo);

                if (aContact == null)
                {
                    m_User.LastError = outInfo;
                }
            }
            catch (Exception exception)
            {
                m_Log.ErrorException("Exception within GetContactFromSearchCache " + m_User.ToLogString(), exception);
            }

            return aContact;
        }

        /// <summary>
        /// Query the list of all opened contacts
        /// </summary>
        /// <returns>A collection of contacts or null if something went wrong</returns>
        public List<Contact> GetOpenedContacts()
        {
            return m_User._Client._ContactController.GetOpenedContacts();
        }

        /// <summary>
        /// Get a specific contact by its address
        /// </summary>
        /// <param name="contactID"></param>
        /// <returns></returns>
        public Contact GetOpenedContact(string contactID)
        {
            return m_User._Client._ContactController.GetOpenedContact(contactID);
        }

        /// <summary>
        /// Find matches in all active databases of the server.
        /// </summary>
        /// <param name="netDatabaseFindOptions">Find options</param>
        /// <returns></returns>
        public List<INetDatabaseContact> Find(NetDatabaseFindExtendedOptions netDatabaseFindOptions)
        {
            ErrorInfo outErrorInfo;

            // The search runs for this user's own contact id. An error is detected by a non-null
            // ErrorInfo, and the returned list can still be null.
            List<INetDatabaseContact> list = m_User._Client._ContactController.FindContacts(m_User.Id, m_User.sContactId, netDatabaseFindOptions, out outErrorInfo);

            if (outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            return list;
        }

        /// <summary>
        /// Sync INetDatabaseContact[] cache from database
        /// </summary>
        /// <param name="etag">Remote cache etag</param>
        /// <param name="datas">Remote cache datas</param>
        /// <returns>the cache datas are missing or are out of date</returns>
        public List<INetDatabaseContact> UpdateContactCacheDatas(Guid etag, List<INetDatabaseContact> datas)
        {
            return m_User._Client._ContactController.UpdateContactCacheDatas(m_User.Id, etag, datas);
        }

        /// <summary>
        /// Find matches in all active databases of the server
        /// </summary>
        /// <param name="sPattern">Pattern</param>
        /// <returns></returns>
        public List<INetDatabaseContact> Find(string sPattern)
        {
            NetDatabaseFindExtendedOptions findOptions = new NetDatabaseFindExtendedOptions();
            findOptions.sLastName = sPattern;
            findOptions.lDisplayNameFormat = 1;
            // Ignore-case is on. The meaning of the first flag is defined by
            // SetDefaultFindOptionsFlags.
            findOptions.SetDefaultFindOptionsFlags(true, /*bIgnoreCase*/true);
            // The search covers only the "CtiUser" database and matches on last name.
            findOptions.slistDatabaseNames = new List<string>(0);
            findOptions.slistDatabaseNames.Add("CtiUser");
            findOptions.lMaxNumEntries = -1; //no max

            ErrorInfo outErrorInfo;

            List<INetDatabaseContact> list = m_User._Client._ContactController.FindContacts(m_User.Id, m_User.sContactId, findOptions, out outErrorInfo);

            if (outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            // Unlike the option-based overload, this one never returns null; on failure it returns
            // an empty list.
            if (list == null) list = new List<INetDatabaseContact>();

            return list;
        }

        /// <summary>
        /// Open contacts to get more informations (Contact Observer).
        /// </summary>
        /// <param name="seqContactIDs">Addresses of contacts to be opened</param>
        /// <param name="nSuspendTimeMilliSec">suspend time in milliseconds</param>
        /// <returns>A list containing the opened contacts</returns>
        public List<Contact> Open(List<string> seqContactIDs, int nSuspendTimeMilliSec = 0)
        {
            // Defaults: do not request permissions, open external contacts too, and keep the
            // contacts that are already open.
            return Open(seqContactIDs,
                true,   // DontRequestPermissions
                false,  // OpenOnlyInternalContacts
                true,   // KeepOtherContactsOpen
                nSuspendTimeMilliSec);
        }

        /// <summary>
        /// Open contacts to get more informations (Contact Observer)
        /// </summary>
        /// <param name="seqContactIDs">Addresses of contacts to be opened</param>
        /// <param name="bDontRequestPermissions">for virtual contacts always pass true</param>
        /// <param name="bOpenOnlyInternalContacts">if true the external contacts will not be opened</param>
        /// <param name="nSuspendTimeMilliSec">suspend time in milliseconds</param>
        /// <returns>A list containing the opened contacts</returns>
        public List<Contact> Open(List<string> seqContactIDs,
            bool bDontRequestPermissions,
            bool bOpenOnlyInternalContacts,
            int nSuspendTimeMilliSec = 0) //FeatureNr1201
        {
            return Open(seqContactIDs,
                bDontRequestPermissions,
                bOpenOnlyInternalContacts,
                true,   // KeepOtherContactsOpen
                nSuspendTimeMilliSec);
        }
        /// <summary>
        /// Open contacts to get more informations (Contact Observer)
        /// </summary>
        /// <param name="sContactID">Address of contact to be opened</param>
        /// <param name="bDontRequestPermissions">for virtual contacts always pass true</param>
        /// <param name="bOpenOnlyInternalContacts">if true the external contacts will not be opened</param>
        /// <param name="nSuspendTimeMilliSec">suspend time in milliseconds</param>
        /// <returns>A list containing the opened contacts</returns>
        public List<Contact> Open(string sContactID,
            bool bDontRequestPermissions,
            bool bOpenOnlyInternalContacts,
            int nSuspendTimeMilliSec = 0) //FeatureNr1201
        {
            // A single address is wrapped in a list; the defaults are the same as in the list
            // overload.
            List<string> pContactIDs = new List<string>();
            pContactIDs.Add(sContactID);
            return Open(pContactIDs,
                bDontRequestPermissions,
                bOpenOnlyInternalContacts,
                true,   // KeepOtherContactsOpen
                nSuspendTimeMilliSec);
        }

        /// <summary>
        /// Open contacts to get more informations (Contact Observer)
        /// </summary>
        /// <param name="seqContactIDs">Addresses of contacts to be opened</param>
        /// <param name="bDontRequestPermissions">for virtual contacts always pass true</param>
        /// <param name="bOpenOnlyInternalContacts">if true the external contacts will not be opened</param>
        /// <param name="bKeepOtherContactsOpen">if false all other active contacts will be closed</param>
        /// <param name="nSuspendTimeMilliSec">suspend time in milliseconds</param>
        /// <returns>A list containing the opened contacts</returns>
        public List<Contact> Open(List<string> seqContactIDs,
            bool bDontRequestPermissions,
            bool bOpenOnlyInternalContacts,
            bool bKeepOtherContactsOpen,
            int nSuspendTimeMilliSec = 0)
        {
            // The returned list holds contacts that were already open, taken from the controller,
            // and clones of contacts opened now. Null or empty ids are skipped. Ids already open
            // are not sent to the server again.
            List<Contact> rContactList = new List<Contact>();

            if (m_Log.IsDebugEnabled) m_Log.Debug("Open Contact START {0}", m_User.ToLogString());

            lock (((System.Collections.ICollection)m_opendContactsAddresses).SyncRoot)
            {
                List<string> newContactIDs = new List<string>();
                foreach (string sContactID in seqContactIDs)
                {
                    if (!string.IsNullOrEmpty(sContactID))
                    {
                        // The id is checked only against the list as it was before this call. A
                        // duplicate id in seqContactIDs is therefore added to newContactIDs twice.
                        if (!m_opendContactsAddresses.Contains(sContactID))
                            newContactIDs.Add(sContactID);
                        else
                            rContactList.Add(m_User._Client._ContactController.GetOpenedContact(sContactID));
                    }
                }

                {
                    ErrorInfo aInfo;
                    List<Contact> lOpenedContacts;

                    // This call is made even when newContactIDs is empty. The server call runs
                    // while the lock is held, so other Open and Close calls wait for it.
                    lOpenedContacts = m_User._Client._ContactController.OpenContact(newContactIDs,
                        new Asn1Boolean(bDontRequestPermissions),       // DontRequestPermissions
                        new Asn1Boolean(bOpenOnlyInternalContacts),     // OpenOnlyInternalContacts
                        nSuspendTimeMilliSec,                           // SuspendTime (e.g. for default)
                        out aInfo);

                    if (lOpenedContacts == null)
                    {
                        // On failure, contacts that were already open are still returned, and the
                        // other contacts are not closed.
                        m_User.LastError = aInfo;
                    }
                    else
                    {
                        
                        foreach (Contact aOpenedContact in lOpenedContacts)
                        {
                            // The controller's own id is recorded, not the requested one. If the
                            // server returns a different form of the address, later events and
                            // Close calls use that form.
                            m_opendContactsAddresses.Add(aOpenedContact.sContactId);

                            // Callers get a clone, so changing the returned object does not change
                            // the controller's copy.
                            rContactList.Add((Contact)aOpenedContact.Clone());
                        }

                        // close other contacts if desired
                        if (!bKeepOtherContactsOpen)
                        {
                            List<string> keysToClose = new List<string>();
                            foreach (string key in m_opendContactsAddresses)
                            {
                                // Keep is decided by the requested ids. A contact the server
                                // opened under a different id than requested would be closed again
                                // here.
                                if (!seqContactIDs.Contains(key))
                                    keysToClose.Add(key);
                            }
                            
                            if(keysToClose.Count > 0)
                                Close(keysToClose);
                        }
                    }
                }
            }

            if (m_Log.IsDebugEnabled) m_Log.Debug("Open Contact END [ContactCount={0}] {1}", rContactList.Count, m_User.ToLogString());

            return rContactList;
        }

        /// <summary>
        /// Close contacts
        /// </summary>
        /// <param name="seqContactIDs">Addresses of contacts to be closed</param>
        /// <returns>false if anything went wrong</returns>
        public bool Close(List<string> seqContactIDs)
        {
            // Close takes the lock before its first line, so the lock is also held while the
            // server call runs.
            lock (((System.Collections.ICollection)m_opendContactsAddresses).SyncRoot)
            {
                // An empty list succeeds without calling the server. A null list throws here.
                if (seqContactIDs.Count <= 0) return true;

                ErrorInfo aErrorInfo = null;
                
                List<string> lContactIDsToClose = new List<string>();
                for (int i = 0; i < seqContactIDs.Count; i++)
                {
                    string sContactId = seqContactIDs[i];
                    // Ids this user did not open are skipped silently, so another user's contacts
                    // are never closed through this path.
                    if (m_opendContactsAddresses.Contains(sContactId))
                        lContactIDsToClose.Add(sContactId);
                }

                // The server call is made even if no requested id was open here.
                bool bOk = m_User._Client._ContactController.CloseContacts(lContactIDsToClose, out aErrorInfo);

                // Local records are removed only if the server call succeeded. On failure all of
                // them stay marked as open.
                if (bOk)
                {
                    for (int i = 0; i < lContactIDsToClose.Count; i++)
                    {
                        string sContactId = lContactIDsToClose[i];
                        
                        m_opendContactsAddresses.Remove(sContactId);
                    }
                }
                else
                {
                    m_User.LastError = aErrorInfo;
                }
                 
                return bOk;
            }
        }

        /// <summary>
        /// Tells if the contact is opened or not
        /// </summary>
        /// <param name="sContactID"></param>
        /// <returns></returns>
        public bool IsContactOpen(string sContactID)
        {
			// This asks the controller, not this user's list. It can return true for a contact
			// that another user opened.
			return m_User._Client._ContactController.GetOpenedContact(sContactID) != null;
        }

        /// <summary>
        /// Sets absent state to contact
        /// </summary>
        /// <param name="absentState">Absent State</param>
        /// <returns>True on success</returns>
        public bool SetAbsentState(AbsentState absentState)
        {
            ErrorInfo outErrorInfo;

            bool bRet = m_User._Client._ContactController.SetAbsentState(absentState, out outErrorInfo);

            // LastError is also set when the call succeeds but still returns an ErrorInfo.
            if (!bRet || outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            return bRet;
        }

        /// <summary>
        /// Gets the absent state
        /// </summary>
        /// <param name="contactId">Contact address</param>
        /// <returns>AbsentState Object</returns>
        public AbsentState GetAbsentState(string contactId)
        {
            ErrorInfo outErrorInfo;
            AbsentState ret = null;

            // On failure, ret may still be null, and callers must check for it.
            bool bRet = m_User._Client._ContactController.GetAbsentState(contactId, out ret, out outErrorInfo);

            if (!bRet || outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            return ret;
        }

        /// <summary>
        /// Sets a custom note
        /// </summary>
        /// <param name="customNote">the note</param>
        /// <returns>True on success</returns>
        public bool SetCustomNote(CustomNote customNote)
        {
            ErrorInfo outErrorInfo;

            bool bRet = m_User._Client._ContactController.SetCustomNote(customNote, out outErrorInfo);

            if (!bRet || outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            return bRet;
        }

        /// <summary>
        /// Clone the backup datas from a user
        /// </summary>
        /// <param name="ToUserGuid">Target user guid</param>
        /// <param name="FromUserGuid">From source user guid</param>
        /// <param name="eTag">The eTag from the source user</param>
        /// <returns></returns>
        public bool CloneContactCacheDatas(Guid ToUserGuid, Guid FromUserGuid, Guid eTag)
        {
            return m_User._Client._ContactController.CloneCacheDatas(ToUserGuid, FromUserGuid, eTag);
        }    

        public bool RequestLargeProfileImage(string contactID, string hashValue, out UserProfileLargeImage userProfileLargeImage)
        {
            userProfileLargeImage = null;

            // An empty or blank contactID means the signed-in user's own contact.
            if (string.IsNullOrWhiteSpace(contactID))
            {
                contactID = m_User.sContactId;
            }

            if (string.IsNullOrWhiteSpace(hashValue))
            {
                // A blank hash is sent as an empty string and never as null.
                hashValue = ""; // no value
            }

            ErrorInfo outErrorInfo;

            bool bRet = m_User._Client._ContactController.RequestLargeProfileImage(contactID, hashValue, out userProfileLargeImage, out outErrorInfo);

            if (!bRet || outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            return bRet;
        }
    }
}
