/*
 * Keeps the signed-in user's own Contact in step with updates the server pushes, and tells
 * subscribers about each change. The constructor stores the contact and then attaches seven
 * protocol handlers. Each handler usually checks the contact ID, clones the contact before and
 * after changing it, records the change in the client's event store when asked, and raises
 * MyContactChangesEvent through OnMyContactChanges. CleanUp detaches the same seven handlers and
 * clears all state. Dynamic rights are read from the server and cached behind a reload flag, and
 * the list of presence-rights challenges is replaced in full on each notification.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;
using UCServerConnector.Model;
using Com.Garlabex.Asn1.Runtime;
using UCServerConnector.EventingArgs;


namespace UCServerConnector.Controller
{
    /// <summary>
    /// Delegate-Function for the MyContactChangesEvent
    /// </summary>
    /// <param name="o">The new/current Contact-Object</param>
    /// <param name="e">The EventArgs of the event</param>
    internal delegate void MyContactControllerEvent(Contact o, MyContactChangeArgs e);

    /// <summary>
    /// Owns the own-contact object and the per-user lists of rights challenges and dynamic rights.
    /// All changes arrive from protocol callbacks, so reads and writes of shared state go through
    /// _syncroot or through the SyncRoot of each list.
    /// </summary>
    internal class MyContactController : ContactControllerBase
    {
        #region Logging
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();
        #endregion

        /// <summary>
        /// The event to notify of all changes on the TheMyContact
        /// </summary>
        public event MyContactControllerEvent MyContactChangesEvent;
                
        /// <summary>
        /// The contact is assigned before GetEvents runs, so no handler can fire before _Contact is
        /// set. A null MyContact is only logged, and _Contact then stays null.
        /// </summary>
        internal MyContactController(Client client, Contact MyContact)
            :
            base(client)
        {
            if (MyContact != null)
            {
                this._Contact = MyContact;
            }
            else
            {
                m_Log.Error("MyContact is null for User [{0}] {1}", client.sUserName, client.ToLogString());
            }
            m_Log.Trace("Constructor MyContactController");
            // Subscribing last means handlers only start receiving callbacks once the controller
            // is fully built.
            this.GetEvents();
        }

        /// <summary>
        /// Holds the challenge list from the most recent MyPresenceRightsChallenge notification.
        /// Access is locked on the list's ICollection.SyncRoot, so the list object is never
        /// replaced and only its contents change.
        /// </summary>
        private List<NetDatabaseContact> m_presenceRightsChallengeRequests = new List<NetDatabaseContact>(0);
        /// <summary>
        /// Cache filled by ReloadMyDynamicRights. It starts empty rather than null, so the first
        /// server load comes from reloadDynamicRights starting as true, not from the null check.
        /// </summary>
        private List<UserDynamicRights> m_dynamicUserRights = new List<UserDynamicRights>();

        /// <summary>
        /// Copies the entries while holding the list's SyncRoot and returns the copy. A caller can
        /// enumerate it while a notification rewrites the stored list. The copy shares the contact
        /// objects, not the list.
        /// </summary>
        internal List<NetDatabaseContact> GetPresenceRightsChallengeRequests()
        {
            var challengeList = new List<NetDatabaseContact>();
            lock (((System.Collections.ICollection)this.m_presenceRightsChallengeRequests).SyncRoot)
            {
                foreach (var contact in m_presenceRightsChallengeRequests)
                {
                    challengeList.Add(contact);
                }
            }
            return challengeList;
        }

        #region Member
        /// <summary>
        /// The lock only guards reading and replacing the reference. Handlers change fields of the
        /// returned object, such as appointments and presence state, after the getter has released
        /// the lock.
        /// </summary>
        internal Contact _Contact
        {
            get 
            {
                Contact result;
                lock(_syncroot)
                {
                    result = m_Contact;
                }
                return result;
           
            }
            private set
            {
                lock(_syncroot)
                    m_Contact = value;
            }
        }
        private Contact m_Contact;
        #endregion

        #region Public Methods

        /// <summary>
        /// Passes no result object and checks only the return code. No challenge data is returned
        /// here. Any nonzero code becomes an ErrorInfo with the ROSE error text, is logged, and the
        /// method returns false.
        /// </summary>
        internal bool AskServerForRightChallenge(out ErrorInfo error4User)
        {
            lock(_syncroot)
            {
                error4User = null;
                AsnRequestMyPresenceRightsChallengeArgument rightChallengeRequest = new AsnRequestMyPresenceRightsChallengeArgument();
                if (m_Log.IsDebugEnabled) m_Log.Debug("asn1Call Event_asnRequestMyPresenceRightsChallenge {0}", m_Client.ToLogString());
                long lRes = m_Client._Connection.protocol.Event_asnRequestMyPresenceRightsChallenge(rightChallengeRequest);
                if (lRes != 0)
                {
                    // No separate error detail exists for this call, so the return code fills both
                    // the code and the detail of the ErrorInfo.
                    error4User = new ErrorInfo(lRes, lRes, "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(lRes), E_ERRORSOURCE.PROTOCOL);
                    m_Log.Error("{0} {1}",error4User.GetError4Log(),  m_Client.ToLogString());
                    return false;
                }
                return true;
            }
        }
        #endregion

        #region Own Methods for event handling

        ///<summary>Subscribes to events notifying about changes in the online status</summary>
        private void GetEvents()
        {
            // Adds seven handlers. CleanUp must remove exactly these seven, or the protocol keeps
            // calling into a controller that has been cleaned up.
            lock (_syncroot)
            {
                m_Log.Trace("Subscribe to Events");
                m_Client._Connection.protocol.UpdateMyContactConfiguration += new ENetROSEInterfaceROSE.asnUpdateMyContactConfiguration(protocol_UpdateMyContactConfiguration);
                m_Client._Connection.protocol.UpdateMyCustomNote += new ENetROSEInterfaceROSE.asnUpdateMyCustomNote(protocol_UpdateMyCustomNote);
                m_Client._Connection.protocol.UpdateMyAbsentState += new ENetROSEInterfaceROSE.asnUpdateMyAbsentState(protocol_UpdateMyAbsentState);
                m_Client._Connection.protocol.UpdateMyCallInformation += new ENetROSEInterfaceROSE.asnUpdateMyCallInformation(protocol_UpdateMyCallInformation);
                m_Client._Connection.protocol.UpdateMyPhoneForwardState += new ENetROSEInterfaceROSE.asnUpdateMyPhoneForwardState(protocol_UpdateMyPhoneForwardState);
                m_Client._Connection.protocol.MyPresenceRightsChallenge += new ENetROSEInterfaceROSE.asnMyPresenceRightsChallenge(protocol_MyPresenceRightsChallenge);
                m_Client._Connection.protocol.UpdateMyAppointment += new ENetROSEInterfaceROSE.asnUpdateMyAppointment(protocol_UpdateMyAppointment);
            }
        }

        /// <summary>
        /// clean up memory
        /// </summary>
        protected internal override void CleanUp()
        {
            // Removing a newly created delegate works because delegate removal matches on target
            // and method, not on the instance. The lists are cleared under their own SyncRoot,
            // which is nested inside _syncroot.
            lock (_syncroot)
            {
                m_Client._Connection.protocol.UpdateMyContactConfiguration -= new ENetROSEInterfaceROSE.asnUpdateMyContactConfiguration(protocol_UpdateMyContactConfiguration);
                m_Client._Connection.protocol.UpdateMyCustomNote -= new ENetROSEInterfaceROSE.asnUpdateMyCustomNote(protocol_UpdateMyCustomNote);
                m_Client._Connection.protocol.UpdateMyAbsentState -= new ENetROSEInterfaceROSE.asnUpdateMyAbsentState(protocol_UpdateMyAbsentState);
                m_Client._Connection.protocol.UpdateMyCallInformation -= new ENetROSEInterfaceROSE.asnUpdateMyCallInformation(protocol_UpdateMyCallInformation);
                m_Client._Connection.protocol.MyPresenceRightsChallenge -= new ENetROSEInterfaceROSE.asnMyPresenceRightsChallenge(protocol_MyPresenceRightsChallenge);
                m_Client._Connection.protocol.UpdateMyAppointment -= new ENetROSEInterfaceROSE.asnUpdateMyAppointment(protocol_UpdateMyAppointment);
                m_Client._Connection.protocol.UpdateMyPhoneForwardState -= new ENetROSEInterfaceROSE.asnUpdateMyPhoneForwardState(protocol_UpdateMyPhoneForwardState);

                lock (((System.Collections.ICollection)this.m_presenceRightsChallengeRequests).SyncRoot)
                {
                    m_presenceRightsChallengeRequests.Clear();
                }
                lock (((System.Collections.ICollection)this.m_dynamicUserRights).SyncRoot)
                {
                    m_dynamicUserRights.Clear();
                }
                // Setting the event field to null drops every external subscriber, so any callback
                // still running afterwards reaches no one in OnMyContactChanges.
                this.MyContactChangesEvent = null;
                base.CleanUp();
            }
        }

        #region Dynamic User Rights

        #region SetMyDynamicRights

        /// <summary>
        /// Sends the full rights list for rightsOwnerID in one call. It does not touch
        /// m_dynamicUserRights or reloadDynamicRights, so a cached list can stay stale after a
        /// successful set.
        /// </summary>
        internal bool SetMyDynamicRights(string rightsOwnerID, List<UserDynamicRights> userDynamicRights, out ErrorInfo error4User)
        {
            error4User = null;
            long ret = 0;

            // An empty list skips the server call completely: ret stays 0 and the method returns
            // true with no error.
            if (userDynamicRights.Count > 0)
            {
                AsnSetSettingsDynamicRightsArgument argument = new AsnSetSettingsDynamicRightsArgument();
                argument.u8sContactID = Common.EnsureAsn1String(rightsOwnerID);

                // Each UserDynamicRights is converted to its ASN form in list order. For example,
                // three entries fill rightList[0] to rightList[2].
                AsnUserDynamicRights[] rightList = new AsnUserDynamicRights[userDynamicRights.Count()];
                int i = 0;
                foreach (var dr in userDynamicRights)
                {
                    rightList[i] = dr.GetAsnObject();
                    i++;
                }
                argument.seqDynamicRightsList = new AsnUserDynamicRightsList(rightList);

                AsnSetSettingsDynamicRightsResult result = new AsnSetSettingsDynamicRightsResult();
                AsnSetSettingsDynamicRightsError error = new AsnSetSettingsDynamicRightsError();
                if (m_Log.IsDebugEnabled) m_Log.Debug("asn1Call Invoke_asnSetSettingsDynamicRights {0}", m_Client.ToLogString());
                ret = m_Connection.protocol.Invoke_asnSetSettingsDynamicRights(argument, result, error, -1);
                if (ret != 0)
                {
                    // The ErrorInfo takes the call's return code together with the detail code and
                    // text that the server put into the error object.
                    error4User = new ErrorInfo(ret, (long)error.errorDetail.mValue, error.u8sErrorString.mValue, E_ERRORSOURCE.PROTOCOL);
                    if (m_Log.IsDebugEnabled) m_Log.Debug(error4User.GetError4Log());
                    return false;
                }
            }
            return ret == 0;
        }
        #endregion

        #region GetMyDynamicRights

        /// <summary>
        /// Runs the fetch under m_dynamicUserRightsLockObject. Only a successful fetch replaces the
        /// cache and clears the reload flag. After a failure both stay as they were, so the next
        /// GetMyDynamicRights call tries the server again.
        /// </summary>
        private bool ReloadMyDynamicRights(ref List<UserDynamicRights> dynamicUserRights, out ErrorInfo error4User)
        {
            bool ret = true;
            lock (m_dynamicUserRightsLockObject)
            {
                ret = GetDynamicRights(ref dynamicUserRights, out error4User);
                if (ret)
                {
                    // The cache and the caller now hold the same list instance. Any change the
                    // caller makes to dynamicUserRights also changes what later calls return.
                    m_dynamicUserRights = dynamicUserRights;
                    reloadDynamicRights = false;
                }
            }
            return ret;
        }

        /// <summary>
        /// A lock object of its own, separate from the list SyncRoot that CleanUp uses, so a reload
        /// does not block on readers of the list itself.
        /// </summary>
        private object m_dynamicUserRightsLockObject = new object();
        // set to true so we load them at least the first time
        private bool reloadDynamicRights = true;  

        /// <summary>
        /// The first call always goes to the server because reloadDynamicRights starts as true.
        /// After a load succeeds, the cached reference is returned with no server call and no lock
        /// until the flag is true again.
        /// </summary>
        internal bool GetMyDynamicRights(ref List<UserDynamicRights> dynamicUserRights, out ErrorInfo error4User)
        {
            error4User = null;

            // we load the dynamic rights if we do not have any or we were told to reload.
            if (this.m_dynamicUserRights == null || reloadDynamicRights)
            {
                return ReloadMyDynamicRights(ref dynamicUserRights, out error4User);
            }
            else
            {
                // Hands out the cached list itself, not a copy.
                dynamicUserRights = this.m_dynamicUserRights;
                return true;
            }

        }

        #endregion

        /// <summary>
        /// Asks the server for the rights of _sMyContactId4Client. dynamicUserRights is replaced
        /// with a new list before the call, so on failure the caller gets an empty list with
        /// error4User set, and the caller's original list is never changed.
        /// </summary>
        internal bool GetDynamicRights(ref List<UserDynamicRights> dynamicUserRights, out ErrorInfo error4User)
        {
            error4User = null;
            AsnGetSettingsDynamicRightsArgument argument = new AsnGetSettingsDynamicRightsArgument();

            dynamicUserRights = new List<UserDynamicRights>();

            argument.u8sContactID = Common.EnsureAsn1String(this._sMyContactId4Client);

            AsnGetSettingsDynamicRightsResult result = new AsnGetSettingsDynamicRightsResult();
            AsnGetSettingsDynamicRightsError error = new AsnGetSettingsDynamicRightsError();
            if (m_Log.IsDebugEnabled) m_Log.Debug("asn1Call Invoke_asnGetSettingsDynamicRights {0}", m_Client.ToLogString());
            long iRet = m_Connection.protocol.Invoke_asnGetSettingsDynamicRights(argument, result, error, -1);

            if (iRet != 0)
            {
                error4User = new ErrorInfo(iRet, error, E_ERRORSOURCE.SERVER);
                if (m_Log.IsDebugEnabled) m_Log.Debug(error4User.GetError4Log());
            }
            else
            {
                // Each returned ASN entry is wrapped in a UserDynamicRights, in server order.
                foreach (var rights in result.seqDynamicRightsList.elements)
                {
                    dynamicUserRights.Add( new UserDynamicRights(rights));
                }
            }
            return iRet == 0;
        }
        #endregion // dynamic user rights

        /// <summary>
        /// Rebuilds the next and actual appointment lists of the own contact and updates its
        /// presence state. Notifications for any other contact ID are ignored. The old snapshot is
        /// taken before any change, and the single change event is raised only after every field is
        /// set.
        /// </summary>
        private void protocol_UpdateMyAppointment(object sender, AsnUpdateMyAppointmentArgument argument)
        {
            Contact oldContact = null;
            Contact newContact = null;

            string id = Common.Asn1ToString(argument.u8sContactID);
            if (m_Log.IsDebugEnabled) m_Log.Debug("UpdateMyAppointment for contact [{0}] {1}", id, this.m_Client.ToLogString());
            // This check uses _sMyContactId4Client, while the log line below prints
            // _Contact.sContactId.
            if (!id.Equals(_sMyContactId4Client))
            {                
                if (m_Log.IsDebugEnabled) m_Log.Debug("protocol_UpdateMyAppointment will be  ignored: ContactId mismatch [{0}!={1}] {2}", id, _Contact.sContactId, m_Client.ToLogString());                
                return;
            }
            // Cloning before the change keeps oldContact independent of the changes made in place
            // below.
            oldContact = (Contact)_Contact.Clone();

            OptionalParameters optParams = new OptionalParameters(argument.optionalParams);

            List<AppointmentEntry> newNextAppointments = new List<AppointmentEntry>();

            // The plain next-appointment field is used first and is kept only if it is valid.
            AppointmentEntry asnNextAppointment = new AppointmentEntry(argument.asnNextAppointment);
            if (asnNextAppointment.bIsValid)
            {
                if (m_Log.IsDebugEnabled) m_Log.Debug("AddNextAppointment [{0}] {1}", asnNextAppointment.sEntryID, this.m_Client.ToLogString());
                newNextAppointments.Add(asnNextAppointment);
            }

            // If the optional parameter decodes, its list replaces the single entry. For example,
            // field entry A plus an optional list of B and C gives [B, C]. If decoding fails, the
            // result stays [A].
            if (optParams.Contains("NextAppointments"))
            {
                OptionalParam param = optParams["NextAppointments"];
                OptionalParamValue value = param.value;
                SEQAppointmentList seqAppointmentList = new SEQAppointmentList();
                Asn1Type asn = seqAppointmentList;
                ErrorInfo err4user;
                if (value.GetElementAsAsnObject(ref asn, out err4user))
                {
                    // The list is cleared only after a successful decode, so a bad optional value
                    // never removes the field entry.
                    newNextAppointments.Clear();
                    foreach (AsnAppointmentEntry element in seqAppointmentList.elements)
                    {
                        AppointmentEntry nextAppointmentByOptParam = new AppointmentEntry(element);
                        if (nextAppointmentByOptParam.bIsValid)
                        {
                            if (m_Log.IsDebugEnabled) m_Log.Debug("AddNextAppointmentByOptParam [{0}] {1}", nextAppointmentByOptParam.sEntryID, this.m_Client.ToLogString());
                            newNextAppointments.Add(nextAppointmentByOptParam);
                        }
                    }
                }
            }

            // The new list replaces the old one as a whole instead of being merged. Invalid
            // entries have already been dropped.
            _Contact.nextAppointments = newNextAppointments;

            List<AppointmentEntry> newActualAppointments = new List<AppointmentEntry>();
            foreach (AsnAppointmentEntry element in argument.seqActualAppointments.elements)
            {
                AppointmentEntry actualAppointment = new AppointmentEntry(element);
                if (actualAppointment.bIsValid)
                {
                    if (m_Log.IsDebugEnabled) m_Log.Debug("AddActualAppointment [{0}] {1}", actualAppointment.sEntryID, this.m_Client.ToLogString());
                    newActualAppointments.Add(actualAppointment);
                }
            }
            _Contact.actualAppointments = newActualAppointments;

            // Presence state is updated last, so the newContact clone below holds appointments and
            // state together.
            _Contact.UpdateContactPresenceState(argument.iPresenceState);

            newContact = (Contact)_Contact.Clone();

            MyContactChangeArgs e = new MyContactChangeArgs(MyContactChangeEventType.UPDATE_MY_APPOINTMENT, oldContact, newContact);
            // Storing depends on _bStoreEvents, but subscribers are notified either way.
            if (m_Client._bStoreEvents) m_Client.AddEvent(newContact, e, E_UCEVENTSTORE_ARG_TYPE.MyContactChangeEventArgs);
            OnMyContactChanges(newContact, e);

        }

        ///<summary>Handles the MyPresenceRightsChallenge from the Protocol and triggers the PresenceRightsChallenge-Event</summary>
        ///<param name="sender">Object that triggered the event</param>
        ///<param name="argument">Depends on the event</param>
        private void protocol_MyPresenceRightsChallenge(object sender, AsnMyPresenceRightsChallengeArgument argument)
        {

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("UpdateMyPresenceRightsChallenge {0}",this.m_Client.ToLogString());
            }

            var oldChallengeList = new List<NetDatabaseContact>();
            var newPresenceRightsChallenge = new MyPresenceRightsChallenge(argument);
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("RightChallengeList has {0} elements {1}", newPresenceRightsChallenge.NetDatabaseContactList.Length,this.m_Client.ToLogString());
            }
            // newChallengeList goes to subscribers. The stored list receives copies of its
            // entries, so a subscriber that edits this list does not change what
            // GetPresenceRightsChallengeRequests returns.
            var newChallengeList = newPresenceRightsChallenge.NetDatabaseContactList.ToList();

            // The old list is copied and the new one written under a single SyncRoot lock, so a
            // concurrent reader sees either the old list or the new one in full.
            lock (((System.Collections.ICollection)this.m_presenceRightsChallengeRequests).SyncRoot)
            {
                foreach (var contact in m_presenceRightsChallengeRequests)
                {
                    oldChallengeList.Add(contact);
                }
                // Clear and Add keep the same list object, whose SyncRoot the other methods lock
                // on.
                m_presenceRightsChallengeRequests.Clear();
                foreach (var contact in newChallengeList)
                {
                    m_presenceRightsChallengeRequests.Add(contact);
                }
            }
            MyContactChangeArgs e = new MyContactChangeArgs(MyContactChangeEventType.MY_PRESENCE_RIGHTS_CHALLENGE, oldChallengeList, newChallengeList);
            Contact newContact = (Contact)_Contact.Clone();
            if (m_Client._bStoreEvents)
            {
                // The event store gets a MyContactRightChangeArgs with the same two lists, while
                // subscribers get a MyContactChangeArgs.
                var o = new MyContactRightChangeArgs(oldChallengeList, newChallengeList);
                m_Client.AddEvent(newContact, o, E_UCEVENTSTORE_ARG_TYPE.MyContactRightChangeEventArgs);
            }
            OnMyContactChanges(newContact, e);

            return;

        }

        ///<summary>Handles an update of the phone forward state and triggers the event</summary>
        private void protocol_UpdateMyPhoneForwardState(object sender, AsnUpdateMyPhoneForwardStateArgument argument)
        {
            // The ID is compared with _Contact.sContactId here, not with _sMyContactId4Client as
            // in the appointment and custom-note handlers.
            string contactId = Common.Asn1ToString(argument.u8sContactID);
            bool HandleEvent = contactId.Equals(_Contact.sContactId);
            if (m_Log.IsDebugEnabled) m_Log.Debug("UpdateMyPhoneForwardState for contact [{0}] [HandleEvent={1}] {2}", contactId, HandleEvent, this.m_Client.ToLogString());

            if (!HandleEvent) return;

            string sLinenumber = Common.Asn1ToString(argument.u8sLinenumber);
            List<LineForward> lines = new List<LineForward>();
            // Every line forward in the notification is wrapped, in order, and none are filtered
            // out.
            for (int i = 0; i < argument.seqLineForwards.elements.Length; i++)
            {
                lines.Add(new LineForward(argument.seqLineForwards.elements[i]));
            }
            // Presence state changes before the forward check, so it is updated even when no event
            // is raised.
            _Contact.UpdateContactPresenceState(argument.iPresenceState);

            List<MyContactChangeArgs> eventArgs = new List<MyContactChangeArgs>();

            // UpdateMyPhoneForwardState fills eventArgs with one entry per change it detects. All
            // of these entries share one clone taken after the update.
            if (_Contact.UpdateMyPhoneForwardState(sLinenumber, lines, eventArgs))
            {
                Contact newContact = (Contact)_Contact.Clone();
                foreach (MyContactChangeArgs e in eventArgs)
                {
                    if (m_Client._bStoreEvents) m_Client.AddEvent(newContact, e, E_UCEVENTSTORE_ARG_TYPE.MyContactChangeEventArgs);
                    OnMyContactChanges(newContact, e);
                }
            }
        }

        ///<summary>Handles an update of the call information an triggers the event for Telefon-Conferencing and Phone-Sessions</summary>
        private void protocol_UpdateMyCallInformation(object sender, AsnUpdateMyCallInformationArgument argument)
        {
            // No contact ID check is made here, so every call-information notification is applied
            // to the own contact.
            string sLineNumber = Common.Asn1ToString(argument.u8sLinePhoneNumber);
            string sConnectionID = Common.Asn1ToString(argument.u8sConnectionID);
                        
            if (m_Log.IsDebugEnabled) m_Log.Debug("UpdateMyCallInformation for connection [{0}] {1}", sConnectionID, this.m_Client.ToLogString());
            
            ContactCallInformation newCallInfo = new ContactCallInformation(argument);

            // Altes Object als Kopie
            Contact oldContact = (Contact)_Contact.Clone();
            // The raw value is assigned directly, not through UpdateContactPresenceState as the
            // other handlers do.
            _Contact.lPresenceState = argument.iPresenceState.mValue;
            
            // Alte Telefonleitungen ermitteln und neueSitzungsdaten in die neue Liste einarbeiten
            if (_Contact.UpdateCallInformation(sLineNumber, sConnectionID, newCallInfo, false))
            {
                // Neues Objekt als Kopie...
                Contact newContact = (Contact)_Contact.Clone();

                //...und als Parameter bereitstellen
                MyContactChangeArgs e = new MyContactChangeArgs(MyContactChangeEventType.UPDATE_MY_CALLINFORMATION, oldContact, newContact);
                // The event store gets the call information object, not the contact, while e
                // carries the contact clones.
                if (m_Client._bStoreEvents) m_Client.AddEvent(newCallInfo, e, E_UCEVENTSTORE_ARG_TYPE.MyContactChangeEventArgs);

                // Telefonleitungen für den alten Kontakt aktualisieren
                _Contact.UpdateCallInformation(sLineNumber, sConnectionID, newCallInfo, true);
                // The second pass changes _Contact again and is cloned once more. Subscribers then
                // receive this later contact, while e.newContact keeps the snapshot taken after
                // the first pass.
                newContact = (Contact)_Contact.Clone();
                OnMyContactChanges(newContact, e);
            }
            else
            {
                // When the first pass reports no change, nothing is stored or raised.
                if (m_Log.IsDebugEnabled) m_Log.Debug("Leitungen nicht aktuell");
            }
        }

        ///<summary>Handles an update of the AbsentState an triggers the event</summary>
        private void protocol_UpdateMyAbsentState(object sender, AsnUpdateMyAbsentStateArgument argument)
        {
            // Notifications for another contact ID are dropped before any cloning.
            string id = Common.Asn1ToString(argument.absentstate.u8sContactId);
            bool HandleEvent = id.Equals(_Contact.sContactId);
            if (m_Log.IsDebugEnabled) m_Log.Debug("UpdateMyAbsentState for contact [{0}] [HandleEvent={1}] {2}", id, HandleEvent, this.m_Client.ToLogString());
            if (!HandleEvent) return;
            AbsentState newAbsentState = new AbsentState(argument.absentstate);
            Contact oldMyContact = (Contact)_Contact.Clone();

            // An event is made only if UpdateMyAbsentState reports a change, so a repeated
            // identical state stays silent.
            if (_Contact.UpdateMyAbsentState(newAbsentState))
            {
                Contact newContact = (Contact)_Contact.Clone();
                // send absentstate only to myself
                MyContactChangeArgs e = new MyContactChangeArgs(MyContactChangeEventType.UPDATE_MY_ABSENTSTATE, oldMyContact, newContact);
                // This event is stored even when _bStoreEvents is false.
                m_Client.AddEvent(newContact, e, E_UCEVENTSTORE_ARG_TYPE.MyContactChangeEventArgs);
                OnMyContactChanges(newContact, e);
            }
        }

        ///<summary>Handles an update of the customNote an triggers the event</summary>
        private void protocol_UpdateMyCustomNote(object sender, AsnUpdateMyCustomNoteArgument argument)
        {
            string id = Common.Asn1ToString(argument.customnote.u8sContactID);
            // The ID is compared with _sMyContactId4Client.
            bool HandleEvent = id.Equals(_sMyContactId4Client);
            if (m_Log.IsDebugEnabled) m_Log.Debug("UpdateMyCustomNote for contact [{0}] [HandleEvent={1}] {2}", id, HandleEvent, this.m_Client.ToLogString());
            if (!HandleEvent) return;
            CustomNote newCustomNote = new CustomNote(argument.customnote);
            // The old and new values in this event are CustomNote clones rather than contacts. The
            // note is cloned before UpdateCustomNote can change it.
            CustomNote oldCustomNote = (CustomNote)_Contact.customNote.Clone();

            if (_Contact.UpdateCustomNote(newCustomNote))
            {
                CustomNote newNote = (CustomNote)_Contact.customNote.Clone();
                Contact newContact = (Contact)_Contact.Clone();
                MyContactChangeArgs e = new MyContactChangeArgs(MyContactChangeEventType.UPDATE_MY_CUSTOMNOTE, oldCustomNote, newNote);
                // This event is stored even when _bStoreEvents is false.
                m_Client.AddEvent(newContact, e, E_UCEVENTSTORE_ARG_TYPE.MyContactChangeEventArgs);
                OnMyContactChanges(newContact, e);
            }
        }

        ///<summary>Handles an update of the ContactConfiguration an triggers the event</summary>
        private void protocol_UpdateMyContactConfiguration(object sender, AsnUpdateMyContactConfigurationArgument argument)
        {
            // The contact ID is read only for logging, and there is no ID check in this handler.
            if (m_Log.IsDebugEnabled)
            {
                string id = Common.Asn1ToString(argument.contactChanged.u8sContactId);
                m_Log.Debug("UpdateMyContactConfiguration for contact [{0}] {1}", id, this.m_Client.ToLogString());
            }
            Contact oldContact = (Contact)_Contact.Clone();
            // The whole contact object is replaced through the private setter instead of being
            // updated in place. References to the old object that are held elsewhere keep the old
            // values.
            _Contact = new Contact(argument.contactChanged);
            Contact newContact = (Contact)_Contact.Clone();
            MyContactChangeArgs e = new MyContactChangeArgs(MyContactChangeEventType.UPDATE_MY_CONTACTCONFIGURATION, oldContact, newContact);
            if (m_Client._bStoreEvents) m_Client.AddEvent(newContact, e, E_UCEVENTSTORE_ARG_TYPE.MyContactChangeEventArgs);
            OnMyContactChanges(newContact, e);
        }
        #endregion

        #region Local event methods

        /// <summary>
        /// Raises MyContactChangesEvent on the calling thread, which for the handlers is the
        /// protocol's callback thread. The delegate is copied into a local before the null check,
        /// so CleanUp setting the event to null cannot cause a null call between the check and the
        /// invoke.
        /// </summary>
        internal void OnMyContactChanges(Contact o, MyContactChangeArgs e)
        {
            if (m_Log.IsDebugEnabled) m_Log.Debug("OnMyContactChanges [EventType={0}] {1}", e.EventType,this.m_Client.ToLogString());
            MyContactControllerEvent handler = this.MyContactChangesEvent;
            if (handler != null)
            {
                handler(o, e);
            }
        }

        #endregion

    }
}
