/*
 * Holds one contact's presence data: presence state, feature and rights bit sets, absence state,
 * custom note, remote database contact, user property bag, optional parameters, appointments and
 * phone lines. A Contact is built from a decoded AsnContact or deep-copied from another Contact
 * through Clone. Every accessor and update method takes the same SyncRoot lock, which can be
 * re-entered, so update methods can call the locked properties while already holding it. Phone
 * line updates never edit the stored list in place: they clone the matching line, change the
 * clone, and swap in a new list. GetPhoto decodes the "jpegPhoto" optional parameter into an
 * image.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization.Json;
using System.IO;
using ENetCLRLib;
using ENetASNLibV4;
using System.Xml.Linq;

namespace UCServerConnector.Model 
{
    public class Contact : System.ICloneable
    {
        #region Private fields
        /// <summary>
        /// Single lock shared by every property getter and setter and by every update method of
        /// this contact; outside code can lock it to read several properties as one consistent set.
        /// </summary>
        public Object SyncRoot = new Object();
        private AbsentState m_absentState = new AbsentState();
        private CustomNote m_customNote = new CustomNote();
        /// <summary>
        /// Raw feature bit set; besides being public, it is the backing value of lContactFeatureSet
        /// and eContactFeatures.
        /// </summary>
        public long m_lContactFeatureSet;
        /// <summary>
        /// Raw presence value from the server; eContactStatePrimary and eContactStatesAdditional
        /// are decoded from it on each read.
        /// </summary>
        private long m_lPresenceState;
        private long m_lMonitorAccessRights;
        private long m_lStaticRights;
        private NetDatabaseContact m_remoteContact = new NetDatabaseContact();
        private UserPropertyBag m_userPropertyBag = new UserPropertyBag();
        private OptionalParameters m_optionalParams = new OptionalParameters();
        private String m_sContactId = String.Empty;
        private String m_sPresenceId = String.Empty;
        private List<AppointmentEntry> m_actualAppointments = new List<AppointmentEntry>();
        private List<AppointmentEntry> m_nextAppointments = new List<AppointmentEntry>();
        /// <summary>
        /// Phone lines of the contact, each with its own call list and line forwards; the update
        /// methods replace this list rather than editing it.
        /// </summary>
        private List<ContactPhoneLine> m_seqPhoneLines = new List<ContactPhoneLine>();
        #endregion

        #region Contructors
        /// <summary>
        /// Leaves every field at its initializer: empty strings, zero rights and state, and new
        /// empty sub-objects and lists.
        /// </summary>
        internal Contact()
        {
        }

        /// <summary>
        /// Deep copy used by Clone. The source's absentState and customNote are cloned without a
        /// null check, so they must be non-null. Null ids become String.Empty. If optionalParams,
        /// remoteContact or userPropertyBag is null on the source, this copy keeps the fresh
        /// default object from the field initializer instead.
        /// </summary>
        internal Contact(Contact con)
        {
            this.m_absentState = (AbsentState)con.absentState.Clone();
            this.m_customNote = (CustomNote)con.customNote.Clone();
            this.m_lContactFeatureSet = con.lContactFeatureSet;
            this.m_lPresenceState = con.lPresenceState;
            this.m_lMonitorAccessRights = con.lMonitorAccessRights;
            this.m_lStaticRights = con.lStaticRights;

            if (con.sContactId != null)
            {
                this.m_sContactId = String.Copy(con.sContactId);
            }
            else
            {
                this.m_sContactId = String.Empty;
            }

            if (con.sPresenceId != null)
            {
                this.m_sPresenceId = String.Copy(con.sPresenceId);
            }
            else
            {
                this.m_sPresenceId = String.Empty;
            }

            if (con.optionalParams != null)
            {
                this.m_optionalParams = (OptionalParameters)con.optionalParams.Clone();
            }

            if (con.remoteContact != null)
            {
                this.m_remoteContact = (NetDatabaseContact)con.remoteContact.Clone();
            }

            if (con.userPropertyBag != null)
            {
                this.userPropertyBag = (UserPropertyBag)con.userPropertyBag.Clone();
            }

            // Each appointment and phone line is cloned one by one, so the copy shares no entries
            // with the source; a null source list gives an empty list.
            List<AppointmentEntry> tmpNextAppointments = new List<AppointmentEntry>();
            if (con.nextAppointments != null)
            {
                foreach (AppointmentEntry entry in con.nextAppointments)
                {
                    tmpNextAppointments.Add((AppointmentEntry)entry.Clone());
                }
            }
            this.nextAppointments = tmpNextAppointments;

            List<AppointmentEntry> tmpActualAppointments = new List<AppointmentEntry>();
            if (con.actualAppointments != null)
            {
                foreach (AppointmentEntry entry in con.actualAppointments)
                {
                    tmpActualAppointments.Add((AppointmentEntry)entry.Clone());
                }
            }
            this.actualAppointments = tmpActualAppointments;

            List<ContactPhoneLine> tmpPhoneLines = new List<ContactPhoneLine>();
            if (con.seqPhoneLines != null)
            {
                foreach (ContactPhoneLine line in con.seqPhoneLines)
                {
                    tmpPhoneLines.Add((ContactPhoneLine)line.Clone());
                }
            }
            this.seqPhoneLines = tmpPhoneLines;
        }

        /// <summary>
        /// Builds the contact from a decoded ASN.1 contact. Integer fields are read through mValue,
        /// and sub-structures are wrapped in their model types.
        /// </summary>
        internal Contact(AsnContact asnContact)
        {
            this.m_sContactId = ENetCLRLib.Common.Asn1ToString(asnContact.u8sContactId);
            this.m_lContactFeatureSet = asnContact.iContactFeatureSet.mValue;
            this.m_lPresenceState = asnContact.iPresenceState.mValue;
            this.m_lMonitorAccessRights = asnContact.iMonitorAccessRights.mValue;
            this.m_lStaticRights = asnContact.iStaticRights.mValue;
            this.m_absentState = new AbsentState(asnContact.asnAbsentState);
            this.m_customNote = new CustomNote(asnContact.asnCustomNote);
            // The absence message is seeded from the custom note text only here; later
            // UpdateCustomNote calls do not touch absentState.sMessage.
            this.m_absentState.sMessage = this.customNote.sNote;
            this.m_remoteContact = new NetDatabaseContact(this.sContactId, asnContact.asnRemoteContact);
            if (this.m_remoteContact != null)
            {
                // The presence id is taken from the remote database contact and not from the ASN
                // contact itself.
                this.m_sPresenceId = this.m_remoteContact.sPresenceID;
            }
            this.m_optionalParams = new OptionalParameters(asnContact.optionalParams);

            // The next-appointment list merges two sources: first the single asnNextAppointment,
            // then any entries in the "NextAppointments" optional parameter.
            List<AppointmentEntry> tmpAppointments = new List<AppointmentEntry>();
            // we need to check, if at least the entryId is available, because otherwise the Appointment ist not filled
            if (asnContact.asnNextAppointment != null && asnContact.asnNextAppointment.u8sEntryID != null && asnContact.asnNextAppointment.u8sEntryID.Length > 0)
            {
                tmpAppointments.Add(new AppointmentEntry(asnContact.asnNextAppointment));
            }
            // The optional parameter is decoded as a SEQAppointmentList. If GetElementAsAsnObject
            // fails, the error is dropped and only the single appointment, if any, is kept.
            if (this.m_optionalParams.Contains("NextAppointments"))
            {
                OptionalParam param = this.optionalParams["NextAppointments"];
                OptionalParamValue value = param.value;
                SEQAppointmentList list = new SEQAppointmentList();
                Com.Garlabex.Asn1.Runtime.Asn1Type toType = list;
                ErrorInfo error;
                if (value.GetElementAsAsnObject(ref toType, out error))
                {
                    foreach (AsnAppointmentEntry entry in list.elements)
                    {
                        tmpAppointments.Add(new AppointmentEntry(entry));
                    }
                }
            }
            this.m_nextAppointments = tmpAppointments;

            this.m_userPropertyBag = new UserPropertyBag();
            // Properties are copied as plain key/value string pairs. asnUserPropertyBag and its
            // element sequence are read without a null check, so they must be present.
            foreach (AsnStringPair pair in asnContact.asnUserPropertyBag.asnProperties.elements)
            {
                this.m_userPropertyBag.Properties.elements.Add(new StringPair(pair.key.mValue, pair.value_.mValue));
            }

            List<AppointmentEntry> tmpActualList = new List<AppointmentEntry>();
            // A missing sequence or element array yields an empty list rather than null, which the
            // methods that read m_actualAppointments and m_seqPhoneLines depend on.
            if (asnContact.seqActualAppointments != null && asnContact.seqActualAppointments.elements != null)
            {
                for (int i = 0; i < asnContact.seqActualAppointments.elements.Length; i++)
                {
                    tmpActualList.Add(new AppointmentEntry(asnContact.seqActualAppointments.elements[i]));
                }
            }
            this.m_actualAppointments = tmpActualList;

            List<ContactPhoneLine> tmpLineList = new List<ContactPhoneLine>();
            if (asnContact.seqPhoneLines != null && asnContact.seqPhoneLines.elements != null)
            {
                for (int i = 0; i < asnContact.seqPhoneLines.elements.Length; i++)
                {
                    tmpLineList.Add(new ContactPhoneLine(asnContact.seqPhoneLines.elements[i]));
                }
            }
            this.m_seqPhoneLines = tmpLineList;
        }

        #endregion

        #region Public methods and members


        /// <summary>
        /// Returns the stored object itself, so changes made through it are seen by this contact
        /// without taking the lock.
        /// </summary>
        public AbsentState absentState
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_absentState;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_absentState = value;
                }
            }
        }


        public CustomNote customNote
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_customNote;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_customNote = value;
                }
            }
        }

        public NetDatabaseContact remoteContact
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_remoteContact;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_remoteContact = value;
                }
            }
        }

        public UserPropertyBag userPropertyBag
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_userPropertyBag;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_userPropertyBag = value;
                }
            }
        }

        #region public methods

        public long lContactFeatureSet
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_lContactFeatureSet;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_lContactFeatureSet = value;
                }
            }
        }

        /// <summary>
        /// Casts the raw bit set to the enum after reading it under the lock; bits with no enum
        /// name are kept.
        /// </summary>
        public E_CONTACT_FEATURES eContactFeatures
        {
            get
            {
                return (E_CONTACT_FEATURES)this.lContactFeatureSet;
            }
        }

        public long lPresenceState
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_lPresenceState;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_lPresenceState = value;
                }
            }
        }

        /// <summary>
        /// Decoded from the raw presence value under the lock through
        /// Common.GetContactPresenceState, so it always matches lPresenceState at the time of the
        /// read.
        /// </summary>
        public E_CONTACT_STATE_PRIMARY eContactStatePrimary
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return Common.GetContactPresenceState(this.m_lPresenceState);
                }
            }
        }

        /// <summary>
        /// Decodes the additional state flags from the same raw presence value as
        /// eContactStatePrimary.
        /// </summary>
        public E_CONTACT_STATES_ADDITIONAL eContactStatesAdditional
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return Common.GetContactPresenceStatesAdditional(this.m_lPresenceState);
                }
            }
        }

        public long lMonitorAccessRights
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_lMonitorAccessRights;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_lMonitorAccessRights = value;
                }
            }
        }

        /// <summary>
        /// Raw monitor access rights read as line access user rights flags.
        /// </summary>
        public E_LINEACCESS_USER_RIGHTS eMonitorAccessRights
        {
            get
            {
                return (E_LINEACCESS_USER_RIGHTS)this.lMonitorAccessRights;
            }
        }

        public long lStaticRights
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_lStaticRights;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_lStaticRights = value;
                }
            }
        }

        /// <summary>
        /// Raw static rights read as global user rights flags; HasStaticRight tests against this
        /// value.
        /// </summary>
        public E_GLOBAL_USERRIGHTS eStaticRights
        {
            get
            {
                return (E_GLOBAL_USERRIGHTS)this.lStaticRights;
            }
        }


        /// <summary>
        /// Read-only from outside; it is only set by the constructors.
        /// </summary>
        internal OptionalParameters optionalParams
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_optionalParams;
                }
            }
        }

        public string sContactId
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_sContactId;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_sContactId = value;
                }
            }
        }

        public String sPresenceId
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_sPresenceId;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_sPresenceId = value;
                }
            }
        }

        /// <summary>
        /// The getter returns the stored list itself, but the setter stores a shallow copy of the
        /// given list. Later changes to the caller's list therefore do not reach this contact,
        /// while the entry objects are still shared.
        /// </summary>
        public List<AppointmentEntry> actualAppointments
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_actualAppointments;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_actualAppointments = new List<AppointmentEntry>(value);
                }
            }
        }
        public List<AppointmentEntry> nextAppointments
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_nextAppointments;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_nextAppointments = new List<AppointmentEntry>(value);
                }
            }
        }

        public List<ContactPhoneLine> seqPhoneLines
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.m_seqPhoneLines;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.m_seqPhoneLines = new List<ContactPhoneLine>(value);
                }
            }
        }


        #region internal methods

        /// <summary>
        /// Finds the first line whose sLinePhoneNumber equals the given number and returns false if
        /// there is none. Otherwise it edits a clone of that line and swaps in a new list. The
        /// updated line is appended at the end, so lines [A,B,C] with A updated become [B,C,A'].
        /// </summary>
        internal bool UpdateCallInformation(String sLinePhoneNumber, String sConnectionID, ContactCallInformation newCallInfo, bool bRemoveIfDestroyed)
        {
            lock (this.SyncRoot)
            {
                List<ContactPhoneLine> tmpLines = new List<ContactPhoneLine>(this.seqPhoneLines);
                ContactPhoneLine oldContactPhoneLine = this.seqPhoneLines.FirstOrDefault(c => c.sLinePhoneNumber == sLinePhoneNumber);
                if (oldContactPhoneLine != null)
                {
                    tmpLines.Remove(oldContactPhoneLine);
                    ContactPhoneLine newContactPhoneLine = (ContactPhoneLine)oldContactPhoneLine.Clone();
                    // Only the first call with a matching connection id is looked at; a duplicate
                    // id later in the list is left alone.
                    ContactCallInformation oldCallInfo = newContactPhoneLine.seqCalls.FirstOrDefault(c => c.sConnectionID == sConnectionID);

                    // Not found: the call is added, unless bRemoveIfDestroyed is set and the new
                    // state is callStateDestroyed. In that case nothing is added, but the line is
                    // still swapped and the method returns true.
                    if (oldCallInfo == null)
                    {
                        if (!bRemoveIfDestroyed || newCallInfo.eCallState != E_CTI_CALLSTATE.callStateDestroyed)
                        {
                            newContactPhoneLine.seqCalls.Add(newCallInfo);
                        }
                    }
                    else
                    {
                        // Found: the entry is replaced at its old index so call order is kept, or
                        // removed when removal is requested and the call is destroyed.
                        if (!bRemoveIfDestroyed || newCallInfo.eCallState != E_CTI_CALLSTATE.callStateDestroyed)
                        {
                            // replace oldCallInfo with newCallInfo
                            int position = newContactPhoneLine.seqCalls.IndexOf(oldCallInfo);
                            newContactPhoneLine.seqCalls[position] = newCallInfo;
                        }
                        else
                        {
                            newContactPhoneLine.seqCalls.Remove(oldCallInfo);
                        }
                    }
                    tmpLines.Add(newContactPhoneLine);
                    this.seqPhoneLines = tmpLines;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Matches lines by sLinePhoneNumber against sLinenumber. Every matching line is replaced,
        /// not just the first, and each replacement moves to the end of the list. The list is
        /// reassigned even when nothing matched, so its reference always changes.
        /// </summary>
        internal bool UpdatePhoneForwardState(NotifyLineForwardStateArgument forwardStateArg)
        {
            lock (this.SyncRoot)
            {
                bool bFound = false;
                List<ContactPhoneLine> oldContactPhoneLines = new List<ContactPhoneLine>(this.seqPhoneLines);
                List<ContactPhoneLine> newContactPhoneLines = new List<ContactPhoneLine>(this.seqPhoneLines);
                // The loop runs over a separate copy, so removing from and adding to
                // newContactPhoneLines inside the loop does not change the sequence being
                // enumerated.
                foreach (ContactPhoneLine oldContactPhoneLine in oldContactPhoneLines)
                {
                    if (oldContactPhoneLine.sLinePhoneNumber == forwardStateArg.sLinenumber)
                    {
                        newContactPhoneLines.Remove(oldContactPhoneLine);
                        ContactPhoneLine newContactPhoneLine = (ContactPhoneLine)oldContactPhoneLine.Clone();
                        // The argument's forward list is assigned as-is, so the new line and the
                        // argument share the same list object.
                        newContactPhoneLine.seqLineForwards = forwardStateArg.lineForwards;
                        newContactPhoneLines.Add(newContactPhoneLine);
                        bFound = true;

                    }
                }
                this.seqPhoneLines = newContactPhoneLines;
                return  bFound;
            }
        }
        /// <summary>
        /// Same swap as UpdatePhoneForwardState, but lines are matched on sNumber, not
        /// sLinePhoneNumber. For each match it also records a change event holding both the old and
        /// the new line. contactChangeArgsList must be non-null whenever some line matches.
        /// </summary>
        internal bool UpdateMyPhoneForwardState(
        String                 sLinePhoneNumber, 
        List<LineForward>     newForward,
        List<UCServerConnector.EventingArgs.MyContactChangeArgs> contactChangeArgsList)
        {
            lock (this.SyncRoot)
            {
                bool bFound = false;
                List<ContactPhoneLine> oldContactPhoneLines = new List<ContactPhoneLine>(this.seqPhoneLines);
                List<ContactPhoneLine> newContactPhoneLines = new List<ContactPhoneLine>(this.seqPhoneLines);
                foreach (ContactPhoneLine oldContactPhoneLine in oldContactPhoneLines)
                {
                    // Each matching line adds its own event, so two lines with the same number
                    // produce two entries in contactChangeArgsList.
                    if (oldContactPhoneLine.sNumber == sLinePhoneNumber)
                    {
                        newContactPhoneLines.Remove(oldContactPhoneLine);
                        ContactPhoneLine newContactPhoneLine = (ContactPhoneLine)oldContactPhoneLine.Clone();
                        newContactPhoneLine.seqLineForwards = newForward;
                        newContactPhoneLines.Add(newContactPhoneLine);
                        UCServerConnector.EventingArgs.MyContactChangeArgs myContactChangeArgs = new 
                            UCServerConnector.EventingArgs.MyContactChangeArgs(UCServerConnector.EventingArgs.MyContactChangeEventType.UPDATE_MY_PHONE_FORWARD_STATE, oldContactPhoneLine, newContactPhoneLine);

                        contactChangeArgsList.Add(myContactChangeArgs);
                        bFound = true;
                    }
                }
                this.seqPhoneLines = newContactPhoneLines;
                return bFound;
            }
        }

        /// <summary>
        /// Stores a clone, so later changes to newAbsentState do not reach this contact. The raw
        /// presence value is copied from the absent state at the same time so the two stay
        /// consistent. The result is always true.
        /// </summary>
        internal bool UpdateMyAbsentState(AbsentState newAbsentState)
        {
            bool found = false;
            lock (this.SyncRoot)
            {
                this.absentState = newAbsentState.Clone() as AbsentState;
                this.lPresenceState = newAbsentState.lPresenceState;
                found = true;
            }
            return found;
        }

        internal bool UpdateContactAbsentState(ContactAbsentState newState)
        {
            bool found = false;
            lock (this.SyncRoot)
            {
                // Converts the contact absent state into the model AbsentState and updates the raw
                // presence value under one lock hold; always returns true.
                this.absentState = new AbsentState(newState);
                this.lPresenceState = newState.lPresenceState;
                found = true;
            }
            return found;
        }

        /// <summary>
        /// Only the raw presence value changes; feature set, absence state and phone lines are
        /// kept.
        /// </summary>
        internal bool UpdateContactPresenceState(Com.Garlabex.Asn1.Runtime.Asn1Integer iPresenceState)
        {
            bool found = false;
            lock (this.SyncRoot)
            {
                this.lPresenceState = iPresenceState.mValue;
                found = true;
            }
            return found;
        }

        /// <summary>
        /// Presence, feature set and remote contact are always overwritten, even with null.
        /// Appointments and note are only replaced when the incoming value is non-null. Phone lines
        /// are always replaced with clones of the incoming lines, so a null incoming list clears
        /// them to an empty list.
        /// </summary>
        internal bool UpdateContactPresenceState(PresenceState newState)
        {
            bool found = false;
            lock (this.SyncRoot)
            {
                this.lPresenceState = newState.lPresenceState;
                this.lContactFeatureSet = newState.lContactFeatureSet;
                this.remoteContact = newState.remoteContact;

                if (newState.nextAppointments != null)
                {
                    nextAppointments = newState.nextAppointments;
                }
                if (newState.seqActualAppointments != null)
                {
                    actualAppointments = newState.seqActualAppointments;
                }
                if (newState.sNote != null)
                {
                   // Goes through the string overload, which edits the existing CustomNote object
                   // in place instead of replacing it.
                   UpdateCustomNote(newState.sNote);
                }

                List<ContactPhoneLine> tmpList = new List<ContactPhoneLine>();
                if (newState.seqPhoneLines != null)
                {
                    foreach (ContactPhoneLine line in newState.seqPhoneLines)
                    {
                        tmpList.Add((ContactPhoneLine)line.Clone());
                    }
                }
                this.seqPhoneLines = tmpList;
                found = true;
            }
            return found;
        }

        /// <summary>
        /// Stores the given object itself, not a clone; always returns true.
        /// </summary>
        internal bool UpdateCustomNote(CustomNote newCustomNote)
        {
            bool found = false;
            lock (this.SyncRoot)
            {
                this.customNote = newCustomNote;
                found = true;
            }
            return found;
        }

        /// <summary>
        /// Changes the text on the current CustomNote object. Anyone holding that object from the
        /// customNote getter sees the new text too.
        /// </summary>
        internal bool UpdateCustomNote(String newCustomNote)
        {
            bool found = false;
            lock (this.SyncRoot)
            {
                this.customNote.sNote = newCustomNote;
                found = true;
            }
            return found;
        }
      #endregion
      #endregion
      #endregion

      #region Helper methods
        /// <summary>
        /// Searches lines in list order and, within each line, calls in order; it returns the first
        /// call with an equal connection id, or null if none match.
        /// </summary>
        public ContactCallInformation GetContactCallInformation(String connectionID)
        {
            lock (this.SyncRoot)
            {
                foreach (ContactPhoneLine line in this.m_seqPhoneLines)
                {
                    List<ContactCallInformation> tmpList = line.seqCalls;
                    ContactCallInformation tmpInformation = tmpList.FirstOrDefault(ci => ci.sConnectionID.Equals(connectionID));
                    if (tmpInformation != null)
                    {
                        return tmpInformation;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Returns null when there are no optional parameters or when "jpegPhoto" is missing or
        /// empty. It does not hold SyncRoot; the optionalParams getter takes the lock only briefly.
        /// </summary>
        public System.Drawing.Image GetPhoto()
        {
            if (this.optionalParams == null)
            {
                return null;
            }

            System.Drawing.Image img = null;
             byte[] photo = this.optionalParams.GetByteArrayParam("jpegPhoto");
            if (photo != null && photo.Length > 0)
            {
                // The MemoryStream is left open on purpose: an image built with Image.FromStream
                // reads from its stream for as long as the image is in use.
                img = System.Drawing.Image.FromStream(new MemoryStream(photo));
            }
            return img;
        }

        /// <summary>
        /// Delegates to the copy constructor, so the result is a deep copy with its own sub-objects
        /// and lists.
        /// </summary>
        public object Clone()
        {
            return new Contact(this);
        }

        /// <summary>
        /// True only when at least one next appointment has a non-empty sEntryID and is marked
        /// valid; an empty or null list gives false.
        /// </summary>
        public bool HasValidNextAppoinment()
        {
            lock (this.SyncRoot)
            {
                bool result = false;
                if(m_nextAppointments == null)
                {
                    return result;
                }
                foreach (AppointmentEntry item in m_nextAppointments)
                {
                    if (!string.IsNullOrEmpty(item.sEntryID) && item.bIsValid)
                    {
                        result = true;
                        break;
                    }
                }
                return result;
            }
        }

        /// <summary>
        /// Enum.HasFlag is true only when all bits of userRight are set. For example, rights 0b0110
        /// asked for 0b0100 give true, but asked for 0b0101 give false. A zero userRight always
        /// gives true.
        /// </summary>
        public bool HasStaticRight(E_GLOBAL_USERRIGHTS userRight)
        {   
            bool containsRight = eStaticRights.HasFlag(userRight);
            return containsRight;
        }
        #endregion
   }
}
