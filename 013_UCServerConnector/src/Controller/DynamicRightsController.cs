using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using ENetASNLibV4;
using ENetCLRLib;
using NLog;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// this controller manage assoctiate for Permission Management is more specific
    /// actually, it's about:
    /// The value: DynamicRights
    /// Mentionned as: PermissionManagment
    /// </summary>
    internal class DynamicRightsController : UCServerConnector.Controller.ControllerBase, UCServerConnector.Model.IDynamicRightProvider
    {
            #region private attributs
        private static Logger m_Log = LogManager.GetCurrentClassLogger();
        private string m_sOwnerContactId = string.Empty;
        /// <summary>
        /// m_userDynamicRightsData can away change therefor it's a volatile variable
        /// so I access to the variable ONLY in <see cref="_DynamicUserRightsData"/>
        /// </summary>
        private volatile DynamicRightProviderDatas m_userDynamicRightsData;
        private DynamicRightsControllerEvent m_dynamicRightChangesEvent;
            #endregion
            #region internal properties
        internal string _sOwnerContactId
        {
            get
            {
                return this.m_sOwnerContactId;
            }
            private set
            {
                this.m_sOwnerContactId = value;
            }
        }
        /// <summary>
        /// get the list from global rights
        /// </summary>
        internal UCServerConnector.DynamicRightProviderDatas _DynamicUserRightsData
        {
            get
            {
                // The volatile field is read and written only under the shared lock, so a snapshot
                // taken inside a handler matches what other locked code sees.
                lock (base._syncroot)
                {
                    return this.m_userDynamicRightsData;
                }
            }
            private set
            {
                lock (base._syncroot)
                {
                    this.m_userDynamicRightsData = value;
                }
            }
        }
            #endregion
        /// <summary>
        /// This event inform about contacts whose dynamic rights have changed
        /// </summary>
        public event DynamicRightsControllerEvent DynamicRightChangesEvent
        {
            add
            {
                DynamicRightsControllerEvent event2;
                // Lock-free add: retry until the field still holds the delegate that was combined,
                // so concurrent adds or removes are not lost.
                DynamicRightsControllerEvent current = this.m_dynamicRightChangesEvent;
                do
                {
                    event2 = current;
                    DynamicRightsControllerEvent event3 = (DynamicRightsControllerEvent) Delegate.Combine(event2, value);
                    current = System.Threading.Interlocked.CompareExchange<DynamicRightsControllerEvent>(ref this.m_dynamicRightChangesEvent, event3, event2);
                }
                while (current != event2);
            }
            remove
            {
                DynamicRightsControllerEvent event2;
                // The same compare-and-retry pattern as add; removing a handler that was never
                // added leaves the list unchanged.
                DynamicRightsControllerEvent current = this.m_dynamicRightChangesEvent;
                do
                {
                    event2 = current;
                    DynamicRightsControllerEvent event3 = (DynamicRightsControllerEvent) Delegate.Remove(event2, value);
                    current = System.Threading.Interlocked.CompareExchange<DynamicRightsControllerEvent>(ref this.m_dynamicRightChangesEvent, event3, event2);
                }
                while (current != event2);
            }
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="DynamicRightsController"/> class.
        /// </summary>
        /// <param name="client">The current Client.</param>
        internal DynamicRightsController(Client client): base(client)
        {
            this._sOwnerContactId = this._sMyContactId4Client;
            // The owner ID comes from the client at construction and never changes afterwards,
            // since the setter is private and used only here.
            this._DynamicUserRightsData = new DynamicRightProviderDatas(this._sOwnerContactId);
            this.GetEvents();
        }
        /// <summary>
        /// Catch the events from the ENetHandler
        /// </summary>
        internal void GetEvents()
        {
            lock (base._syncroot)
            {
                // Handlers are added under the lock; CleanUp removes the same three, so each must
                // be attached once to avoid duplicate calls.
                this.m_Connection.protocol.SettingsDynamicRightsChanged += new ENetASNLibV4.ENetROSEInterfaceROSE.asnSettingsDynamicRightsChanged(this.protocol_SettingsDynamicRightsChanged);
                this.m_Connection.protocol.SettingsDynamicGroupRightsChanged += new ENetASNLibV4.ENetROSEInterfaceROSE.asnSettingsDynamicGroupRightsChanged(this.protocol_SettingsDynamicGroupRightsChanged);
                this.m_Connection.protocol.SettingsGlobalDynamicRightsChanged += new ENetASNLibV4.ENetROSEInterfaceROSE.asnSettingsGlobalDynamicRightsChanged(this.protocol_SettingsGlobalDynamicRightsChanged);
            }
        }
        /// <summary>
        /// Clears this instance.
        /// </summary>
        protected internal override void CleanUp()
        {
            lock (base._syncroot)
            {
                this.m_Connection.protocol.SettingsDynamicRightsChanged -= new ENetASNLibV4.ENetROSEInterfaceROSE.asnSettingsDynamicRightsChanged(this.protocol_SettingsDynamicRightsChanged);
                this.m_Connection.protocol.SettingsDynamicGroupRightsChanged -= new ENetASNLibV4.ENetROSEInterfaceROSE.asnSettingsDynamicGroupRightsChanged(this.protocol_SettingsDynamicGroupRightsChanged);
                this.m_Connection.protocol.SettingsGlobalDynamicRightsChanged -= new ENetASNLibV4.ENetROSEInterfaceROSE.asnSettingsGlobalDynamicRightsChanged(this.protocol_SettingsGlobalDynamicRightsChanged);
                // Handlers are detached before base cleanup, so no server event can reach a
                // half-cleaned controller.
                base.CleanUp();
            }
        }

        #region react on on events handled from the ENetHandler
        private void protocol_SettingsGlobalDynamicRightsChanged(object sender, ENetASNLibV4.AsnSettingsGlobalDynamicRightsChangedArgument argument)
        {
            lock (base._syncroot)
            {
                // Snapshot before replacing, so the old and new effective rights can be compared
                // per opened contact; cloning keeps later replacements from altering this copy.
                DynamicRightProviderDatas dynamicOldUserData = (DynamicRightProviderDatas)this._DynamicUserRightsData.Clone();

                // create new global dynamic rights by ANS data
                var globalRights = new UCServerConnector.Model.UserDynamicRights(argument.globalDynamicRights);

                this.ReplaceGlobalRights(globalRights);

                // The second snapshot is taken after the replacement and under the same lock, so
                // no other handler can change the data between the two snapshots.
                DynamicRightProviderDatas dynamicNewUserData = (DynamicRightProviderDatas)this._DynamicUserRightsData.Clone();

                List<ClientContentContact> oldContactValues = new List<ClientContentContact>();
                List<ClientContentContact> newContactValues = new List<ClientContentContact>();
                    // compare old and new dynamic rights
                if (this.DynamicRightsHasChanged(ref oldContactValues, dynamicOldUserData, ref newContactValues, dynamicNewUserData))
                {
                    // Storing is optional, while subscribers are notified whenever any opened
                    // contact changed; subscribers receive only the new values.
                    if (this.m_Client._bStoreEvents == true)
                    {
                        // info client (over event)
                        ContactChangeArgs4Store args = new ContactChangeArgs4Store(ContactChangeEventType.UPDATE_DYNAMICRIGHTS,
                                                                                    oldContactValues,
                                                                                    newContactValues,
                                                                                    dynamicOldUserData,
                                                                                    dynamicNewUserData);

                        this.m_Client.AddEvent(null, args, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                    }
                    this.OnDynamicRightsChanges(new ContactChangeArgs(ContactChangeEventType.UPDATE_DYNAMICRIGHTS, newContactValues));
                }
            }
        }

        private void protocol_SettingsDynamicGroupRightsChanged(object sender, ENetASNLibV4.AsnSettingsDynamicGroupRightsChangedArgument argument)
        {
            lock (base._syncroot)
            {
                // A missing list or missing elements ends the handler without changing data or
                // raising events; an empty element list still replaces the group rights with an
                // empty list.
                if (((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).seqDynamicRightsList == null)
                {
                    return;
                }
                if (((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).seqDynamicRightsList.elements == null)
                {
                    return;
                }

                DynamicRightProviderDatas dynamicOldUserData = (DynamicRightProviderDatas)this._DynamicUserRightsData.Clone();

                List<UserDynamicRights> groupRights = new List<UserDynamicRights>();

                foreach (ENetASNLibV4.AsnUserDynamicRights dynamicRight in ((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).seqDynamicRightsList.elements)
                {
                    // transform ASN into local datas
                    UserDynamicRights localdynamicRights = new UserDynamicRights(dynamicRight);
                    groupRights.Add(localdynamicRights);
                }
                // which group would repleace
                string groupContactID = ENetCLRLib.Common.Asn1ToString(((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).u8sContactID);
                // The group list is replaced as a whole for the contact ID sent by the server, not
                // merged entry by entry.
                this.ReplaceGroupRights(groupContactID, groupRights);

                DynamicRightProviderDatas dynamicNewUserData = (DynamicRightProviderDatas)this._DynamicUserRightsData.Clone();

                List<ClientContentContact> oldContactValues = new List<ClientContentContact>();
                List<ClientContentContact> newContactValues = new List<ClientContentContact>();
                    // compare old and new dynamic rights
                if (this.DynamicRightsHasChanged(ref oldContactValues, dynamicOldUserData, ref newContactValues, dynamicNewUserData))
                {
                    if (this.m_Client._bStoreEvents == true)
                    {
                        // info client (over event)
                        ContactChangeArgs4Store args = new ContactChangeArgs4Store(ContactChangeEventType.UPDATE_DYNAMICRIGHTS,
                                                                                    oldContactValues,
                                                                                    newContactValues,
                                                                                    dynamicOldUserData,
                                                                                    dynamicNewUserData);

                        this.m_Client.AddEvent(null, args, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                    }
                    this.OnDynamicRightsChanges(new ContactChangeArgs(ContactChangeEventType.UPDATE_DYNAMICRIGHTS, newContactValues));
                }
            }
        }

        private void protocol_SettingsDynamicRightsChanged(object sender, ENetASNLibV4.AsnSettingsDynamicRightsChangedArgument argument)
        {
            lock (base._syncroot)
            {
                if (((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).seqDynamicRightsList == null)
                {
                    return;
                }
                if (((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).seqDynamicRightsList.elements == null)
                {
                    return;
                }

                bool bRightsChanged = false;
                var dynamicCachedRights = new List<UCServerConnector.Model.UserDynamicRights>();
                var dynamicUserIndividualRights = new List<UCServerConnector.Model.UserDynamicRights>();
                DynamicRightProviderDatas dynamicOldUserData = (DynamicRightProviderDatas)this._DynamicUserRightsData.Clone();

                string ContactId = ENetCLRLib.Common.Asn1ToString(((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).u8sContactID);

                var oldContactValues = new List<ClientContentContact>();
                var newContactValues = new List<ClientContentContact>();

                foreach (ENetASNLibV4.AsnUserDynamicRights dynamicRight in ((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).seqDynamicRightsList.elements)
                {
                    string contactID = ENetCLRLib.Common.Asn1ToString(dynamicRight.u8sObjectID);

                    var targetContact = this.m_Client._ContactController.GetOpenedContact(contactID);
                    // Entries for contacts that are not currently opened are kept in the individual
                    // list passed to ReplaceIndividualRights below but produce no old/new contact
                    // pair; they are still written to the content cache by the second loop.
                    if (targetContact == null)
                    {
                        dynamicUserIndividualRights.Add(new UserDynamicRights(dynamicRight));
                        continue;
                    }
                    UserDynamicRights effectiveOldRights = GetEffectivUserRights(contactID, dynamicOldUserData);

                    // copy ASN into local datas
                    UserDynamicRights userDynamicRight = new UserDynamicRights(dynamicRight);
                    dynamicUserIndividualRights.Add(userDynamicRight);

                    // An entry equal to the contact's previous effective rights is still kept in
                    // the individual list above, but produces no old/new contact pair and does not
                    // count as a change.
                    if (userDynamicRight.Equals(effectiveOldRights))
                    {
                        continue;
                    }

                    var isUCCntact = targetContact.remoteContact.IsUCServerContact();
                    var cloneDynamicRight = new ClientContentContact(targetContact);
                    cloneDynamicRight.SetNewStoreId(targetContact.remoteContact);
                    cloneDynamicRight.DynamicRights = new DynamicRights(ContactId, isUCCntact, effectiveOldRights);
                    oldContactValues.Add(cloneDynamicRight);

                    var cloneNewDynamicRight = new ClientContentContact(targetContact);
                    cloneNewDynamicRight.SetNewStoreId(targetContact.remoteContact);
                    cloneNewDynamicRight.DynamicRights = new DynamicRights(ContactId, isUCCntact, userDynamicRight);
                    newContactValues.Add(cloneNewDynamicRight);

                    dynamicCachedRights.Add(userDynamicRight);
                    bRightsChanged = true;
                }
                // All entries are stored as individual rights, and the stored
                // list is replaced, not merged, for this owner ID. An empty list clears all
                // individual rights of that owner.
                ReplaceIndividualRights(ContactId, dynamicUserIndividualRights);

                // replace cached individual dynamic rights by new individual datas
                foreach (ENetASNLibV4.AsnUserDynamicRights dynamicRight in ((ENetASNLibV4.AsnSetSettingsDynamicRightsArgument)argument).seqDynamicRightsList.elements)
                {
                    UserDynamicRights userDynamicRight = new UserDynamicRights(dynamicRight);
                    this.m_Client._ClientContentController.UpdateDynamicRightsInCache(userDynamicRight);
                }

                // Only changes in the individual rights themselves are compared here; the minimum
                // right level is not checked, unlike the global and group handlers.
                if (bRightsChanged == true)
                {
                    if (this.m_Client._bStoreEvents == true)
                    {
                        // The new snapshot is taken only when events are stored, and after
                        // ReplaceIndividualRights, so it reflects the replaced individual list.
                        DynamicRightProviderDatas dynamicNewUserData = (DynamicRightProviderDatas)this._DynamicUserRightsData.Clone();
                        // info client (over event)
                        ContactChangeArgs4Store args = new ContactChangeArgs4Store(ContactChangeEventType.UPDATE_DYNAMICRIGHTS,
                                                                                    oldContactValues,
                                                                                    newContactValues,
                                                                                    dynamicOldUserData,
                                                                                    dynamicNewUserData);

                        this.m_Client.AddEvent(null, args, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
                    }

                    this.OnDynamicRightsChanges(new ContactChangeArgs(ContactChangeEventType.UPDATE_DYNAMICRIGHTS, newContactValues));
                }
            }
        }
        #endregion

        #region react to own events and do/give information
        private void OnDynamicRightsChanges(ContactChangeArgs e)
        {
            lock (base._syncroot)
            {
                m_Log.Trace("OnDynamicRightsChanges: [{0}] {1}", e.EventType, this.m_Client.ToLogString());
                    // exit, when there's no subscriber
                DynamicRightsControllerEvent event2 = this.m_dynamicRightChangesEvent;
                if (event2 != null)
                {
                    foreach (Delegate delegate2 in event2.GetInvocationList())
                    {
                        DynamicRightsControllerEvent actionReceiver = (DynamicRightsControllerEvent)delegate2;
                        System.ComponentModel.ISynchronizeInvoke target = actionReceiver.Target as System.ComponentModel.ISynchronizeInvoke;
                            // if called user interface
                            // than is event handling maybe not thread save
                        try
                        {
                            // A subscriber that is a UI control needing marshalling is called
                            // through BeginInvoke, so this thread does not wait on the UI thread
                            // while the controller lock is still held.
                            if ((target != null) && target.InvokeRequired)
                            {
                                target.BeginInvoke(actionReceiver, new Object[] { this, e });
                            }
                            else
                            {
                                actionReceiver(this, e);
                            }
                        }
                        catch (Exception ex)
                        {
                            m_Log.ErrorException("OnDynamicRightsChanges Exception " + this.m_Client.ToLogString(), ex);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Compare if a dynamicRight has change
        /// </summary>
        /// <param name="oldRightDatas">The old right datas.</param>
        /// <param name="oldContactValues">The old contact values, in witch place the old contactValue will be save in case that dynamicRight has changed.</param>
        /// <param name="newRightDatas">The new right datas.</param>
        /// <param name="newContactValues">The new contact values, in witch place the new contactValue will be save in case that dynamicRight has changed.</param>
        /// <returns></returns>
        private bool DynamicRightsHasChanged(ref List<ClientContentContact> oldContactValues, DynamicRightProviderDatas oldRightDatas, ref List<ClientContentContact> newContactValues, DynamicRightProviderDatas newRightDatas)
        {
            // Every opened contact is compared, not only the ones named in the change, because a
            // global or group change can affect any of them.
            var bRightsChanged = false;
                    string ContactId = this._sOwnerContactId;
                List<Contact> OpenedContacts = this.m_Client._ContactController.GetOpenedContacts();

                foreach (var contact in OpenedContacts)
                {
                    string contactID = contact.sContactId;
                    var oldEffectiveRights = GetEffectivUserRights(contactID, oldRightDatas);
                    var effectiveRights = GetEffectivUserRights(contactID, newRightDatas);
                    // A contact counts as changed if either its effective rights or its minimum
                    // level differ. A group change can move the minimum level while the merged
                    // rights compare equal.
                    bool bContactHasChanged = !effectiveRights.Equals(oldEffectiveRights);

                    var oldClientMinLevel = GetEffectivMinRightLevel(contactID, oldRightDatas);
                    var newClientMinLevel = GetEffectivMinRightLevel(contactID, newRightDatas);
                    bContactHasChanged = bContactHasChanged || oldClientMinLevel != newClientMinLevel;

                    if (bContactHasChanged == true)
                    {
                        bool isUCContact = contact.remoteContact.IsUCServerContact();
                        
                        var oldContactClone = new ClientContentContact(contact);
                        // The DynamicRights built here use the owner's ID, while each clone keeps
                        // the contact's own data, so the owner/contact pairing stays consistent
                        // across all entries.
                        oldContactClone.DynamicRights = new DynamicRights(ContactId, isUCContact, oldEffectiveRights);
                        oldContactValues.Add(oldContactClone);

                        var newContactClone = new ClientContentContact(contact);
                        newContactClone.DynamicRights = new DynamicRights(ContactId, isUCContact, effectiveRights);
                        newContactValues.Add(newContactClone);

                        bRightsChanged = true;
                    }
                }
            return bRightsChanged;
        }
        #endregion

        #region internal access/change data methods
        /// <summary>
        /// reload new permission management datas
        /// </summary>
        /// <param name="error4User">The error for a short message</param>
        /// for more info go to error.message in detail or use the for the library user make wording
        /// <returns>
        /// if the server action was successful it is true, less error message
        /// </returns>
        internal bool ReloadDynamicRightsFromServer(out UCServerConnector.ErrorInfo error4User)
        {
            UCServerConnector.Model.UserDynamicRights globalRights = null;

            // The three queries run in order, and the first failure returns false with its error
            // before any data is replaced, so a failed reload leaves all cached rights untouched.
            if (this.m_Client._ServerSettingsController.GetSettingsGlobalDynamicRights(out globalRights, out error4User) == false)
            {
                return false;
            }

            List<UCServerConnector.Model.UserDynamicRights> dynamicGroupRights;
            if (this.m_Client._ServerSettingsController.GetSettingsDynamicGroupRights(out dynamicGroupRights, out error4User) == false)
            {
                return false;
            }


            List<UCServerConnector.Model.UserDynamicRights> dynamicUserIndividualRights;
            if (this.m_Client._ServerSettingsController.GetSettingsDynamicRights(out dynamicUserIndividualRights, out error4User) == false)
            {
                return false;
            }
            
            // Replacement happens only after all three reads succeed. The replacements are not
            // under one lock, so a reader may briefly see new global rights with old group rights.
            this.ReplaceGlobalRights(globalRights);
            // Reloaded group and individual rights are keyed by the owner ID, the same key the
            // lookups use.
            this.ReplaceGroupRights(this._sOwnerContactId, dynamicGroupRights);
            this.ReplaceIndividualRights(this._sOwnerContactId, dynamicUserIndividualRights);

            return true;
        }
        /// <summary>
        /// Replaces the global rights.
        /// </summary>
        /// <param name="globalRights">The global rights.</param>
        public void ReplaceGlobalRights(UCServerConnector.Model.UserDynamicRights globalRights)
        {
            lock (base._syncroot)
            {
                this._DynamicUserRightsData.ReplaceGlobalRights(globalRights);
            }
        }
        /// <summary>
        /// Replaces the group rights.
        /// </summary>
        /// <param name="ownerContactID">The owner contact ID.</param>
        /// <param name="dynamicUserGroupRights">The dynamic user group rights.</param>
        public void ReplaceGroupRights(string ownerContactID, List<UCServerConnector.Model.UserDynamicRights> dynamicUserGroupRights)
        {
            lock (base._syncroot)
            {
                this._DynamicUserRightsData.ReplaceGroupRights(ownerContactID, dynamicUserGroupRights);
            }
        }
        /// <summary>
        /// Replaces the individual rights.
        /// </summary>
        /// <param name="ownerContactID">The owner contact ID.</param>
        /// <param name="dynamicUserIndividualRights">The dynamic user individual rights.</param>
        public void ReplaceIndividualRights(string ownerContactID, List<UCServerConnector.Model.UserDynamicRights> dynamicUserIndividualRights)
        {
            lock (base._syncroot)
            {
                this._DynamicUserRightsData.ReplaceIndividualRights(ownerContactID, dynamicUserIndividualRights);
            }
        }
        #endregion

        //* search in global, group and individual
        #region access to effective dynamic rights
        /// <summary>
        /// Gets the effectiv user rights.
        /// </summary>
        /// <param name="contactId">The contact id.</param>
        /// <param name="userCurrentRights">The user current rights.</param>
        /// <param name="userIndividualRights">The user individual rights, optimize case!</param>
        /// <returns></returns>
        public UserDynamicRights GetEffectivUserRights(string contactId, DynamicRightProviderDatas userCurrentRights = null, UserDynamicRights userIndividualRights = null)
        {
                lock (base._syncroot)
                {
                    // The caller's individual rights, when given, seed the result and are then
                    // enhanced with global, group and individual entries; the passed object itself
                    // is modified, so callers wanting a preview should pass a copy.
                    var result = userIndividualRights
                                        ?? new UserDynamicRights(contactId, E_DYNAMIC_RIGHT_LEVEL.NOT_SET);

                    // get from global!
                            if (userCurrentRights == null)
                            {
                                userCurrentRights = this._DynamicUserRightsData;
                            }
					        // if set from individual just overwrite these the rights into the dynamic rights 
					        if (userCurrentRights._DynamicGlobalUserRights != null)
					        {
						        // Order matters: global first, then group, then individual, each
						        // enhancing the result, so when levels are set more specific
						        // settings are applied later.
						        result.EnhanceDynamicRights(userCurrentRights._DynamicGlobalUserRights);
					        }
                            // Lookups are keyed by the owner ID, not by contactId; the contact is
                            // then matched case-insensitively inside that list, and only its first
                            // match is used.
                            var dynamicGroupRights = userCurrentRights.GetGroupRights(this._sOwnerContactId);
                            if (dynamicGroupRights.Count > 0)
                            {
                                var DynamicContactGroupRights = dynamicGroupRights.FirstOrDefault(
                                    c => c.sContactID.Equals(contactId, StringComparison.InvariantCultureIgnoreCase));
						        // if set from individual just overwrite these the rights into the dynamic rights 
						        if (DynamicContactGroupRights != null)
						        {
							        result.EnhanceDynamicRights(DynamicContactGroupRights);
						        }
					        }
                            var dynamicIndividualRights = userCurrentRights.GetIndividualRights(this._sOwnerContactId);
                            if (dynamicIndividualRights.Count > 0)
                            {
                                var userDynamicIndividualRights = dynamicIndividualRights.FirstOrDefault(
						                c => c.sContactID.Equals(contactId, StringComparison.InvariantCultureIgnoreCase));
						        // if set from individual just overwrite these the rights into the dynamic rights 
						        if (userDynamicIndividualRights != null)
						        {
							        result.EnhanceDynamicRights(userDynamicIndividualRights);
						        }
					        }
                            result.LogDynamicRights(m_Log);
                    return result;
                }
        }

        /// <summary>
        /// Searches the min. right level for the current contact in global and group!
        /// </summary>
        /// <param name="contactId">The contact id</param>
        /// <param name="userCurrentRights">The dynamic user right provider</param>
        /// <returns>The effective right level</returns>
		public E_DYNAMIC_RIGHT_LEVEL GetEffectivMinRightLevel(string contactId, DynamicRightProviderDatas userCurrentRights = null)
		{
			lock (base._syncroot)
			{
				DynamicRights rights = new DynamicRights(contactId);
                        if (userCurrentRights == null)
                        {
                            userCurrentRights = this._DynamicUserRightsData;
                        }
                        // Unlike GetEffectivUserRights, no null check is made on the global rights
                        // here, and individual rights are left out, so this gives the level the
                        // owner can reach from global and group alone.
                        rights.EnhanceDynamicRights(userCurrentRights._DynamicGlobalUserRights);

                        var dynamicGroupRights = userCurrentRights.GetGroupRights(this._sOwnerContactId);
                        if (dynamicGroupRights.Count > 0)
                        {
                            var DynamicContactGroupRights = dynamicGroupRights.FirstOrDefault(
                                c => c.sContactID.Equals(contactId, StringComparison.InvariantCultureIgnoreCase));
						    if (DynamicContactGroupRights != null)
						    {
							    rights.EnhanceDynamicRights(DynamicContactGroupRights);
						    }
					    }

				var rightLevelFromCurrent = rights.GetRightLevel(this);

				// An unset level is treated as LOCKED. For example, with no global level and no
				// group entry for the contact, the result is LOCKED rather than NOT_SET.
				if (rightLevelFromCurrent == E_DYNAMIC_RIGHT_LEVEL.NOT_SET)
				{
                        rightLevelFromCurrent = E_DYNAMIC_RIGHT_LEVEL.LOCKED;
                }
                rights.LogDynamicRights(m_Log);
				return rightLevelFromCurrent;
			}
		}

        /// <summary>
        /// overwrite given rights in active dynamic rights only for information, don't do something - get back value
        /// </summary>
        /// <param name="ownerId">The owner id</param>
        /// <param name="userIndividualDynamicRights">The user own individual dynamic rights</param>
        /// <returns>The effective rights</returns>
        public UserDynamicRights GetEffectivRightLevel(string ownerId, DynamicRights userIndividualDynamicRights)
        {
            string contactId = userIndividualDynamicRights.sContactID;
            // The given rights seed the merge, so the result is a preview; stored data is not
            // changed, though the passed object itself may be modified.
            var result = GetEffectivUserRights(contactId, null, userIndividualDynamicRights);
            result.LogDynamicRights(m_Log);
            return result;
        }

        public E_DYNAMIC_RIGHT_LEVEL PossibleMinRightLevel(string sContactId)
        {
            // Reads the current data directly; the same as calling GetEffectivMinRightLevel with
            // null.
            return GetEffectivMinRightLevel(sContactId, this._DynamicUserRightsData);
        }

        #endregion
    }
}
