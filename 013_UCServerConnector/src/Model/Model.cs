using System;
using System.Collections.Generic;
using Com.Garlabex.Asn1.Runtime;


namespace UCServerConnector.Model
{
    /// <summary>
    /// Configuration of a UCServer user profile
    /// </summary>
    public class UserProfile
    {
        private OptionalParameters  optionalParams;        

        /// <summary>
        /// Contact data of the user
        /// </summary>
        public NetDatabaseContact   remoteContact;


        public long               lMonitorLineRights;    //!< rights for monitor lines (call recording)
        public long                 lUserStaticRights;      //!< the user right bitmask defined in E_UCUSERRIGHTS, logical OR'ed

        public E_LINEACCESS_USER_RIGHTS eMonitorLineRights
        {
            get
            { 
                return (E_LINEACCESS_USER_RIGHTS)this.lMonitorLineRights; 
            }

            set
            {
                this.lMonitorLineRights = (long)value; 
            }
        }

        public E_GLOBAL_USERRIGHTS eUserStaticRights
        {
            get
            { 
                return (E_GLOBAL_USERRIGHTS)this.lUserStaticRights; 
            }

            set
            {
                this.lUserStaticRights = (long)value; 
            }
        }

        public bool                 bEnabled = true;          //!< Whether the user is enabled
        public string               sUserName = "";         //!< User name
        public string               sSIPUri = "";           //!< SIP URI
        public string               sSAMAccountName = "";   //!< Account alias, what users need to login with
        public string               sPassword = "";         //!< Password    mandatory, if empty no login is possible
        public string               sCallRecordingNumber="";//!< Number for phone call recording
        public string               sMailboxNumber = "";     //!< Number for mailbox recording
        public string               sHomeServer = "";   //!< Where the server is (used for load balancing)
        public string               sObjectGuid = ""; //!< object guid
        public string               sDNPath = ""; //!< objects distinguished name path

        /// <summary>
        /// Public number of user at a PBX
        /// </summary>
        public string               sPhoneNumber = ""; 

        /// <summary>
        /// Secondary phone number of user at PBX
        /// </summary>
        public string               sPhoneSecondary = ""; //!< additional number (not yet supported)

        /// <summary>
        /// List of dynamic rights of the user
        /// </summary>
        private List<UserDynamicRights> userDynamicRightsList = new List<UserDynamicRights>();

        /// <summary>
        /// Property bag for a list of key/value pairs for unknown use
        /// </summary>
        public UserPropertyBag propertyBag;

        /// <summary>
        /// List of user lines to monitor
        /// </summary>
        public List<string> userMonitorLineList;

           
        /// <summary>
        /// Default constructor 
        /// </summary>
        public UserProfile()
        {
            this.sObjectGuid = System.Guid.NewGuid().ToString();
            this.propertyBag = new UserPropertyBag();
            this.userDynamicRightsList = new List<UserDynamicRights>();
            this.userMonitorLineList = new List<string>();
        }

        /// <summary>
        /// create a new user profile object, convert from asn1 native object
        /// </summary>
        /// <param name="asnUserProfile">asn1 native object.</param>
        internal UserProfile(ENetASNLibV4.AsnUserProfile asnUserProfile)
        {
            // The wire carries enabled as an integer, and only the value 1 counts as enabled. Any
            // other value, including 0 or 2, gives a disabled profile.
            this.bEnabled = (asnUserProfile.iEnabled.mValue == 1);
            this.sUserName = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sUserName);
            this.sSIPUri = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sSIPURI);
            this.sSAMAccountName = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sSAMAccountName);
            this.sPassword = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sPassword);
            this.sCallRecordingNumber = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sCallRecordingNumber);
            this.sMailboxNumber = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sMailboxNumber);
            this.sHomeServer = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sHomeServer);
            // This constructor does not chain to the default constructor, so no fresh GUID is
            // generated here. The server's GUID is used exactly as it was received.
            this.sObjectGuid = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sobjectGUID);
            this.sPhoneNumber = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sPhoneNumber);
            this.sPhoneSecondary = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sPhoneSecondary);
            this.sDNPath = ENetCLRLib.Common.Asn1ToString(asnUserProfile.u8sDNPath);
            this.optionalParams = new OptionalParameters(asnUserProfile.optionalParams);
            // The contact is built with the SIP URI, so the SIP URI must be assigned before this
            // line.
            this.remoteContact = new NetDatabaseContact(sSIPUri, asnUserProfile.asnUserContact);
            this.lMonitorLineRights = asnUserProfile.iMonitorLineRights.mValue;
            this.lUserStaticRights = asnUserProfile.iUserStaticRights.mValue;
            this.propertyBag = new UserPropertyBag(asnUserProfile.asnUserPropertyBag);
            
            // Both the list and its element array may be absent on the wire. Either one being
            // absent leaves the dynamic rights list empty, not null.
            if((asnUserProfile.userDynamicRights != null) && (asnUserProfile.userDynamicRights.elements != null))
            {
                foreach (var element in asnUserProfile.userDynamicRights.elements)
                {
                    this.userDynamicRightsList.Add(new UserDynamicRights(element));
                }
            }
            
            // This list is always created, so callers and GetAsnObject can rely on it being
            // non-null even when the wire list is absent.
            this.userMonitorLineList = new List<string>();
            if (asnUserProfile.userMonitorLineList != null)
            {
                // Only the list itself is checked for null here. The element array is read
                // directly.
                foreach (var element in asnUserProfile.userMonitorLineList.elements)
                {
                    // Each monitor line keeps only its phone number.
                    this.userMonitorLineList.Add(ENetCLRLib.Common.Asn1ToString(element.u8sPhoneNumber));
                }
            }
        }


        /// <summary>
        /// converts this object into asn1 native object
        /// 
        /// used internally to serialize profile before transfer
        /// </summary>
        /// <returns>asn1 object</returns>
        internal ENetASNLibV4.AsnUserProfile GetAsnObject()
        {
            ENetASNLibV4.AsnUserProfile ret = new ENetASNLibV4.AsnUserProfile();
            ret.iEnabled = this.bEnabled ? new Asn1Integer(1) : new Asn1Integer(0);
            ret.iMonitorLineRights = new Asn1Integer(this.lMonitorLineRights);
            ret.iUserStaticRights = new Asn1Integer(this.lUserStaticRights);
            ret.u8sCallRecordingNumber = ENetCLRLib.Common.EnsureAsn1String(this.sCallRecordingNumber);
            ret.u8sDNPath = ENetCLRLib.Common.EnsureAsn1String(this.sDNPath);
            ret.u8sHomeServer = ENetCLRLib.Common.EnsureAsn1String(this.sHomeServer);
            ret.u8sMailboxNumber = ENetCLRLib.Common.EnsureAsn1String(this.sMailboxNumber);
            ret.u8sPassword = ENetCLRLib.Common.EnsureAsn1String(this.sPassword);
            ret.u8sPhoneNumber = ENetCLRLib.Common.EnsureAsn1String(this.sPhoneNumber);
            ret.u8sPhoneSecondary = ENetCLRLib.Common.EnsureAsn1String(this.sPhoneSecondary);
            ret.u8sSAMAccountName = ENetCLRLib.Common.EnsureAsn1String(this.sSAMAccountName);
            ret.u8sSIPURI = ENetCLRLib.Common.EnsureAsn1String(this.sSIPUri);
            ret.u8sUserName = ENetCLRLib.Common.EnsureAsn1String(this.sUserName);
            ret.u8sobjectGUID = ENetCLRLib.Common.EnsureAsn1String(this.sObjectGuid);

            // A zero-length list object is always sent, so the wire field is never null even when
            // the profile has no dynamic rights.
            ret.userDynamicRights = new ENetASNLibV4.AsnUserDynamicRightsList(0);
            if (this.userDynamicRightsList.Count > 0)
            {
                // Elements are copied in list order into an array sized to the list. For example,
                // three rights become indexes 0, 1 and 2.
                ENetASNLibV4.AsnUserDynamicRights[] newUserDynamicRightsList = new ENetASNLibV4.AsnUserDynamicRights[this.userDynamicRightsList.Count];
                int counter = 0;
                foreach (var element in this.userDynamicRightsList)
                {
                    newUserDynamicRightsList[counter] = element.GetAsnObject();
                    counter++;
                }

                ret.userDynamicRights = new ENetASNLibV4.AsnUserDynamicRightsList();
                ret.userDynamicRights.elements = newUserDynamicRightsList;
            }

            // create internal element 
            ret.userMonitorLineList = new ENetASNLibV4.AsnUserMonitorLineList();
            // The array is sized to the list count. An empty monitor line list is sent as a
            // zero-length array, never as null.
            ret.userMonitorLineList.elements = new ENetASNLibV4.AsnUserMonitorLine[this.userMonitorLineList.Count];
            for (int c = 0; c < this.userMonitorLineList.Count; c++)
            {
                string phone = this.userMonitorLineList[c];
                ret.userMonitorLineList.elements[c] = new ENetASNLibV4.AsnUserMonitorLine(ENetCLRLib.Common.EnsureAsn1String(phone));
            }

            // This requires a non-null property bag. Both constructors set one.
            ret.asnUserPropertyBag = this.propertyBag.GetAsnObject();

            // A profile without contact data still sends a contact object. Its display name is
            // taken from the already converted user name.
            if (this.remoteContact != null)
            {
                ret.asnUserContact = this.remoteContact.GetAsnObject();
            }
            else
            {
                ret.asnUserContact = new ENetASNLibV4.AsnNetDatabaseContact();
                // This assignment reuses the ASN.1 string object set for u8sUserName above, so the
                // user name must be assigned first.
                ret.asnUserContact.u8sDisplayName = ret.u8sUserName;
            }


            // When there are no optional parameters, the wire field stays as the generated ASN.1
            // type left it.
            if (this.optionalParams != null)
            {
                ret.optionalParams = this.optionalParams.GetAsnObject();
            }

            return ret;
        }

        /// <summary>
        /// clone method to supply with a deep copy of this instance.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // MemberwiseClone copies strings, numbers and rights by value. remoteContact,
            // propertyBag and userMonitorLineList are replaced by copies below.
            UserProfile ret = (UserProfile)this.MemberwiseClone();
            ret.remoteContact = this.remoteContact != null ? (NetDatabaseContact)this.remoteContact.Clone() : null;
            ret.propertyBag = this.propertyBag != null ? (UserPropertyBag)this.propertyBag.Clone() : null;
            ret.userMonitorLineList = this.userMonitorLineList != null ? new List<string>(this.userMonitorLineList) : null;
            ret.optionalParams = this.optionalParams != null ? (OptionalParameters)this.optionalParams.Clone() : null;
            // The dynamic rights get a new list with cloned items, so changes to the copy's rights
            // do not reach the original.
            ret.userDynamicRightsList = new List<UserDynamicRights>();
            foreach (var item in this.userDynamicRightsList)
            {
                ret.userDynamicRightsList.Add((UserDynamicRights)item.Clone());
            }

            return ret;
        }

    }


    /// <summary>
    /// large image data for a contact
    /// </summary>
    public class UserProfileLargeImage
    {
        internal OptionalParameters optionalParams;

        /// <summary>
        /// Contact's database unique identifier.
        /// </summary>
        public string sContactId
        { get; internal set; }

        /// <summary>
        /// result value from server. Probably success or fail
        /// </summary>
        public long lResult
        { get; internal set; }


        /// <summary>
        /// actual private image data to keep until read
        /// </summary>
        private byte[] m_imageDataLarge;

        /// <summary>
        /// The data for a large image of the contact.
        /// 
        /// The access is done from outside this type to receive the data. The data is discarded afterwords.
        /// </summary>
        public byte[] ImageDatas
        { 
            get
            {
                return m_imageDataLarge;
            }

            internal set
            {
                this.m_imageDataLarge = value;
            }
        }
        

        /// <summary>
        /// if available the hash value of the image data
        /// </summary>
        public string sHashValue = "";

        /// <summary>
        /// initialize a large image response from ucserver
        /// </summary>
        /// <param name="contactId">Contact ID of the requested image</param>
        /// <param name="result">ucserver response</param>
        internal UserProfileLargeImage(string contactId, ENetASNLibV4.AsnRequestLargeProfileImageResult result)
        {
            this.sContactId = contactId;
            // For a null result, lResult stays 0, sHashValue stays empty, optionalParams stays
            // null, and no image data is set.
            if (result != null)
            {                
                this.lResult = result.iResult.mValue;
                this.sHashValue = ENetCLRLib.Common.Asn1ToString(result.u8sImageHash);
                this.optionalParams = new OptionalParameters(result.optionalParams);

                // Only the result code decides whether image bytes are kept. Any code other than
                // success or up-to-date drops the data.
                switch (this.lResult)
                {
                    case (long)E_USERPROFILE_REQUEST_RESULT.E_RESULT_SUCCESS:   // result ok -> copy image binary data
                        // A success result without image data yields a null image rather than an
                        // empty array.
                        if (result.sImageData != null)
                        {
                            // The byte array from the ASN.1 object is stored as is, not copied.
                            this.ImageDatas = result.sImageData.mValue;
                        }
                        else
                        {
                            this.ImageDatas = null;
                        }
                    break;
                    case (long)E_USERPROFILE_REQUEST_RESULT.E_RESULT_UP_TO_DATE:    // data is up to date, no action needed
                        // For up-to-date, bytes are kept only if the server sent them. Otherwise
                        // the image stays null because this object is new.
                        if(result.sImageData != null)
                        {
                            this.ImageDatas = result.sImageData.mValue;
                        }
                    break;

                    case (long)E_USERPROFILE_REQUEST_RESULT.E_RESULT_NO_RESULT:    // no image available
                    default:
                        this.ImageDatas = null;
                        break;
                }
            }

        }
    }

    /// <summary>
    /// A property bag in a Net5 database user 
    /// </summary>
    public class UserPropertyBag : ICloneable
    {
        public StringPairList Properties = new StringPairList();


        internal UserPropertyBag(ENetASNLibV4.AsnUserPropertyBag asnUserPropertyBag)
        {
            // This requires the wire bag, its property list and the element array to be non-null.
            // Properties are added in wire order, and duplicate keys are kept.
            for (int c = 0; c < asnUserPropertyBag.asnProperties.elements.Length; c++)
            {
                ENetASNLibV4.AsnStringPair asnProperty = asnUserPropertyBag.asnProperties.elements[c];
                StringPair property = new StringPair(ENetCLRLib.Common.Asn1ToString(asnProperty.key), ENetCLRLib.Common.Asn1ToString(asnProperty.value_));
                this.Properties.Add(property);
            }
        }

        internal UserPropertyBag()
        {

        }

        internal ENetASNLibV4.AsnUserPropertyBag GetAsnObject()
        {
            return new ENetASNLibV4.AsnUserPropertyBag(this.Properties.GetAsnObject());
        }

        public object Clone()
        {
            // Properties are cloned so the copy and the original do not share one list.
            return new UserPropertyBag()
            {
                Properties = (StringPairList)this.Properties.Clone()
            };
        }
    }


    /// <summary>
    /// State of a contact
    /// </summary>
    public class AbsentState : ICloneable
    {
        public long             lAbsentState;     //!< use E_ABSENTSTATE
        public long             lPresenceState;   //!< use E_CONTACT_STATE

        internal OptionalParameters optionalParams;

        public DateTime     dateTimeFrom;       //!< the start date and time of the absent state from a user, only valid if periodIsSet is given
        public DateTime     dateTimeTo;         //!< the end date and time of the absent state from a user, only valid if periodIsSet is given. If no end time is given set value to something like '3000-01-01 00:00:00'
        public string       sAbsentReason; //!< is a freetext message for a caller
        public string       sContactId;    //!< the users ID
        public string       sMessage;      //!< is a freetext message for a caller
        public string       sUsername;     //!< the users Name

        public E_ABSENTSTATE eAbsentState
        {
            get
            { 
                // The value is cast through int, so a long outside the int range is truncated
                // before it becomes the enum.
                return (E_ABSENTSTATE)(int)this.lAbsentState;
            }
            set
            {
                // The enum is stored as its int value.
                this.lAbsentState = (int)value;
            }
        }

        public AbsentState()
        {
            this.sAbsentReason= string.Empty;
            this.sMessage     = string.Empty;
            this.sUsername    = string.Empty;
            // This is the starting value before any other constructor runs. The other constructors
            // chain here and then overwrite it.
            this.lAbsentState = 4;
        }

        /// <summary>
        /// Chaining to the default constructor keeps the reason, message and user name non-null if
        /// the wire strings are absent.
        /// </summary>
        internal AbsentState(ENetASNLibV4.AsnAbsentState asnAbsentState) : this()
        {
            this.lAbsentState = asnAbsentState.iAbsentState.mValue;
            this.lPresenceState = asnAbsentState.iPresenceState.mValue;
            this.optionalParams = new OptionalParameters(asnAbsentState.optionalParams);
            this.sAbsentReason = ENetCLRLib.Common.Asn1ToString(asnAbsentState.u8sAbsentReason);
            this.sContactId = ENetCLRLib.Common.Asn1ToString(asnAbsentState.u8sContactId);
            this.sMessage = ENetCLRLib.Common.Asn1ToString(asnAbsentState.u8sMessage);
            this.sUsername = ENetCLRLib.Common.Asn1ToString(asnAbsentState.u8sUsername);
            // The wire times are OLE automation dates, a day count as a double, which are
            // converted to DateTime.
            this.dateTimeFrom = Common.FromOADate((asnAbsentState.stTimeFrom).mValue);
            this.dateTimeTo = Common.FromOADate((asnAbsentState.stTimeTo).mValue);
        }

        internal AbsentState(String pContactId, String pUsername, ENetASNLibV4.AsnPresenceState asnPresenceState) : this()
        {
            this.sContactId = pContactId;
            this.sUsername = pUsername;

            this.lPresenceState = asnPresenceState.iPresenceState.mValue;
            // The presence message carries no absent state of its own, so the absent state is
            // derived from the presence value. lPresenceState must be assigned first.
            this.lAbsentState = this.GetAbsentStateFromPresenceState(lPresenceState);
            this.optionalParams = new OptionalParameters(asnPresenceState.optionalParams);
            this.sAbsentReason = ENetCLRLib.Common.Asn1ToString(asnPresenceState.u8sAbsentReason);
            this.sMessage = ENetCLRLib.Common.Asn1ToString(asnPresenceState.u8sAbsentMessage);
            // The presence message carries its times as plain values, not as a system time
            // wrapper.
            this.dateTimeFrom = Common.FromOADate(asnPresenceState.utcAbsentStartTime);
            this.dateTimeTo = Common.FromOADate(asnPresenceState.utcAbsentEndTime);
        
        }

        public AbsentState(ContactAbsentState contactAbsentState) : this()
        {
            this.lPresenceState = contactAbsentState.lPresenceState;
            this.lAbsentState = GetAbsentStateFromPresenceState(lPresenceState);
            // This requires optionalParams on the source to be non-null. It is cloned so the two
            // objects do not share parameters.
            this.optionalParams = (OptionalParameters)contactAbsentState.optionalParams.Clone();
            this.dateTimeFrom = contactAbsentState.dateAbsentStartTime;
            this.dateTimeTo = contactAbsentState.dateAbsentEndTime;
            this.sAbsentReason = contactAbsentState.sAbsentReason;
            this.sContactId = contactAbsentState.sContactID;
            this.sMessage = contactAbsentState.sAbsentMessage;

        }

        internal ENetASNLibV4.AsnAbsentState GetAsnObject()
        {
            ENetASNLibV4.AsnAbsentState presenceState = new ENetASNLibV4.AsnAbsentState();
            presenceState.iAbsentState = new Asn1Integer(lAbsentState);
            presenceState.iPresenceState = new Asn1Integer(lPresenceState);
            presenceState.u8sContactId = ENetCLRLib.Common.EnsureAsn1String(this.sContactId);
            presenceState.u8sAbsentReason = ENetCLRLib.Common.EnsureAsn1String(this.sAbsentReason);
            presenceState.u8sMessage = ENetCLRLib.Common.EnsureAsn1String(this.sMessage);
            presenceState.u8sUsername = ENetCLRLib.Common.EnsureAsn1String(this.sUsername);
            // Dates are sent as OLE automation dates. For example, 1899-12-30 00:00 becomes 0.0
            // and 1900-01-01 12:00 becomes 2.5.
            presenceState.stTimeFrom = new ENetASNLibV4.AsnSystemTime(this.dateTimeFrom.ToOADate());
            presenceState.stTimeTo = new ENetASNLibV4.AsnSystemTime(this.dateTimeTo.ToOADate());

            if (this.optionalParams != null)
            {
                presenceState.optionalParams = this.optionalParams.GetAsnObject();
            }
            
            return presenceState;
        }

        /// <summary>
        /// calculates the absent state from the presence state value
        /// </summary>
        /// <returns>the absent state value.</returns>
        private long GetAbsentStateFromPresenceState(long currentPresenceState)
        {
            E_ABSENTSTATE pState = E_ABSENTSTATE.NOTSET;
            // Only the primary part of the presence value decides the absent state. Any primary
            // state not listed maps to NOTSET.
            E_CONTACT_STATE_PRIMARY state = Common.GetContactPresenceState(currentPresenceState);
            switch (state)
            {
                case E_CONTACT_STATE_PRIMARY.ABSENT:
                    pState = E_ABSENTSTATE.OUTOFOFFICE;
                    break;
                case E_CONTACT_STATE_PRIMARY.AVAILABLE:
                    pState = E_ABSENTSTATE.NOTABSENT;// Contact can be called ignore setting in Contactinfo
                    break;
                case E_CONTACT_STATE_PRIMARY.BUSY:
                    pState = E_ABSENTSTATE.BUSY;
                    break;
                case E_CONTACT_STATE_PRIMARY.DONOTDISTURB:
                    pState = E_ABSENTSTATE.DONOTDISTURB;
                    break;
                case E_CONTACT_STATE_PRIMARY.UNCONTROLLED:
                default:
                    pState = E_ABSENTSTATE.NOTSET;
                    break;
            }

            return (long)pState;
        }

        public object Clone()
        {
            // The clone is made by converting to the wire object and back. Only fields carried on
            // the wire survive, and both dates pass through the OLE automation date conversion.
            return new AbsentState(GetAsnObject());
        }
    }


    /// <summary>
    /// Type for setting and receiving appointment on database side
    /// </summary>
    public class AppointmentEntry : ICloneable
    {
        public bool             bAllDay;        //!<  Whether appointment is all day
        public bool             bIsValid;       //!<  Whether appointment is valid
        public long             lDuration;      //!<  Duration in minutes
        public long             lImportance;    //!<  The appointment importance as E_APPOINTMENT_IMPORTANCE
        public long             lSensitivity;   //!<  The appointment sensitivity as E_APPOINTMENT_SENSITIVITY
        public long             lStatus;        //!<  The appointment state as E_APPOINTMENTSTATE
        public DateTime     dateEnd;        //!<  End of appointment
        public DateTime     dateStart;      //!<  Begin of appointment
        public string       sCategory = "";      //!<  Category
        public string       sDataSource = "";    //!<  Source of appointment
        public string       sEntryID = "";       //!<  ID of database entry
        public string       sOwner = "";         //!<  Owner of the appointment
        public string       sSubject = "";       //!<  Subject of appointment
        public string       sText = "";          //!<  Text of appointment

        /// <summary>
        /// This starts non-null so GetAsnObject and Clone can use it without a check.
        /// </summary>
        private OptionalParameters optionalParams = new OptionalParameters();

        public AppointmentEntry()
        {
        }

        /// <summary>
        /// convert asn1 native type into this instance
        /// </summary>
        /// <param name="asnAppointment">native asn1 (C/C++) type</param>
        internal AppointmentEntry(ENetASNLibV4.AsnAppointmentEntry asnAppointment)
        {
            this.bAllDay = asnAppointment.bAllDay.mValue;
            this.bIsValid = asnAppointment.bIsValid.mValue;
            this.lDuration = asnAppointment.iDuration.mValue;
            this.lImportance = asnAppointment.iImportance.mValue;
            this.lSensitivity = asnAppointment.iSensitivity.mValue;
            this.lStatus = asnAppointment.iStatus.mValue;
            // This replaces the initializer's empty parameter set with the one received from the
            // wire.
            this.optionalParams = new OptionalParameters(asnAppointment.optionalParams);
            // The wire times are OLE automation dates converted to DateTime.
            this.dateEnd = Common.FromOADate((asnAppointment.stEnd).mValue);
            this.dateStart = Common.FromOADate((asnAppointment.stStart).mValue);
            this.sCategory = ENetCLRLib.Common.Asn1ToString(asnAppointment.u8sCategory);
            this.sDataSource = ENetCLRLib.Common.Asn1ToString(asnAppointment.u8sDataSource);
            this.sEntryID = ENetCLRLib.Common.Asn1ToString(asnAppointment.u8sEntryID);
            this.sOwner = ENetCLRLib.Common.Asn1ToString(asnAppointment.u8sOwner);
            this.sSubject = ENetCLRLib.Common.Asn1ToString(asnAppointment.u8sSubject);
            this.sText = ENetCLRLib.Common.Asn1ToString(asnAppointment.u8sText);
        }

        public E_APPOINTMENTSTATE eState
        {
            get
            {
                // The value is cast through int, so longs outside the int range are truncated.
                return (E_APPOINTMENTSTATE)(int)this.lStatus;
            }

            set
            {
                this.lStatus = (int)value;
            }
        }

        /// <summary>
        /// The <see cref="E_APPOINTMENT_IMPORTANCE"/> of an appointment
        /// </summary>
        public E_APPOINTMENT_IMPORTANCE eImportance
        {
            get
            {
                return (E_APPOINTMENT_IMPORTANCE)(int)this.lImportance;
            }

            set
            {
                this.lImportance = (int)value;
            }
        }

        /// <summary>
        /// The <see cref="E_APPOINTMENT_SENSITIVITY"/> of an appointment
        /// </summary>
        public E_APPOINTMENT_SENSITIVITY eSensitivity
        {
            get
            {
                return (E_APPOINTMENT_SENSITIVITY)(int)this.lSensitivity;
            }

            set
            {
                this.lSensitivity = (int)value;
            }
        }
        
        /// <summary>
        /// the location of an appointment
        /// </summary>
        public string sLocation
        {
            get
            {
                // The location has no wire field of its own. It is kept as the optional parameter
                // "Location".
                string value = null;
                // A missing parameter set or a missing key both read as an empty string, never
                // null.
                if (optionalParams == null)
                {
                    return string.Empty;
                }

                if (optionalParams.TryGetParamValue("Location", out value))
                {
                    return value;
                }
                else
                {
                    return string.Empty;
                }
            }

            set
            {
                string val = value;
                // Both null and empty are stored as an empty string, so the key is always present
                // after any set.
                if (string.IsNullOrEmpty(val))
                {
                    val = string.Empty;
                }

                if (optionalParams == null)
                {
                    optionalParams = new OptionalParameters();
                }

                // The old entry is removed first so only one "Location" parameter exists.
                if (optionalParams.GetParam("Location") != null)
                {
                    optionalParams.Remove("Location");
                }

                optionalParams.Add(new OptionalParam("Location", val));
            }
        }

        internal ENetASNLibV4.AsnAppointmentEntry GetAsnObject()
        {
            ENetASNLibV4.AsnAppointmentEntry ret = new ENetASNLibV4.AsnAppointmentEntry();
            ret.bAllDay = new Asn1Boolean(this.bAllDay);
            ret.bIsValid = new Asn1Boolean(this.bIsValid);
            ret.iDuration = new Asn1Integer(this.lDuration);
            ret.iImportance = new Asn1Integer(this.lImportance);
            ret.iSensitivity = new Asn1Integer(this.lSensitivity);
            ret.iStatus = new Asn1Integer(this.lStatus);
            // This requires optionalParams to be non-null. The initializer and constructors set
            // it.
            ret.optionalParams = optionalParams.GetAsnObject();
            // Dates are sent as OLE automation dates.
            ret.stEnd = new ENetASNLibV4.AsnSystemTime(this.dateEnd.ToOADate());
            ret.stStart = new ENetASNLibV4.AsnSystemTime(this.dateStart.ToOADate());
            ret.u8sCategory = ENetCLRLib.Common.EnsureAsn1String(this.sCategory);
            ret.u8sDataSource = ENetCLRLib.Common.EnsureAsn1String(this.sDataSource);
            ret.u8sEntryID = ENetCLRLib.Common.EnsureAsn1String(this.sEntryID);
            ret.u8sOwner = ENetCLRLib.Common.EnsureAsn1String(this.sOwner);
            ret.u8sSubject = ENetCLRLib.Common.EnsureAsn1String(this.sSubject);
            ret.u8sText = ENetCLRLib.Common.EnsureAsn1String(this.sText);


            return ret;
        }

        /// <summary>
        /// clone method to supply with a deep copy of this instance.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            AppointmentEntry ret = (AppointmentEntry)this.MemberwiseClone();
            // The parameters are cloned so that setting sLocation on the copy does not change the
            // original.
            ret.optionalParams = (OptionalParameters)this.optionalParams.Clone();

            return ret;
        }
    }


    /// <summary>
    /// A custom note object for adding data to
    /// </summary>
    public class CustomNote : ICloneable
    {
        /// <summary> The contact id of the note - needed for deletion</summary>
        public string sContactID;

        /// <summary> The username of the user which created the note</summary>
        public string sUsername;

        /// <summary> A note, could be one or multiple word</summary>
        public string sNote;

        private OptionalParameters optionalParams;

        public CustomNote()
        {
        }

        /// <summary>
        /// create a new call note instance by native asn1 object
        /// </summary>
        /// <param name="asnCustomNote"></param>
        internal CustomNote(ENetASNLibV4.AsnCustomNote asnCustomNote)
        {
            // This constructor sets optionalParams from the wire, while the default constructor
            // leaves it null.
            this.sContactID = ENetCLRLib.Common.Asn1ToString(asnCustomNote.u8sContactID);
            this.sUsername = ENetCLRLib.Common.Asn1ToString(asnCustomNote.u8sUsername);
            this.sNote = ENetCLRLib.Common.Asn1ToString(asnCustomNote.u8sNote);
            this.optionalParams = new OptionalParameters(asnCustomNote.optionalParams);
        }

        internal ENetASNLibV4.AsnCustomNote GetAsnObject()
        {
            ENetASNLibV4.AsnCustomNote ret = new ENetASNLibV4.AsnCustomNote();
            ret.u8sContactID = ENetCLRLib.Common.EnsureAsn1String(this.sContactID);
            ret.u8sUsername = ENetCLRLib.Common.EnsureAsn1String(this.sUsername);
            ret.u8sNote = ENetCLRLib.Common.EnsureAsn1String(this.sNote);

            // Notes built with the default constructor have no parameters, so the wire field stays
            // unset for them.
            if (optionalParams != null)
            {
                ret.optionalParams = optionalParams.GetAsnObject();                
            }            

            return ret;
        }


        /// <summary>
        /// clone method to supply with a deep copy of this instance.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // The clone is made by a wire round trip. Only the contact ID, user name, note and
            // optional parameters are carried over.
            ENetASNLibV4.AsnCustomNote newAsnObject = this.GetAsnObject();
            return new CustomNote(newAsnObject);
        }
    }

    /// <summary>
    /// A ucserver optional param type, holding one pair of value and identifer at a time
    /// </summary>
    public class OptionalParam : ICloneable
    {
        private NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();


        /// <summary>
        /// key of the parameter. This string must be unique in this object and this object must be unique in defining optional parameter values.
        /// Not case sensitive.
        /// </summary>
        public string skey
        { get; set; }
                
        /// <summary>
        /// The actual parameter value to save.
        /// </summary>
        /// <remarks>
        /// Only one of eValueType at one time not and space of the separate '_strVal, _lVal, _binaryVal' is allowed to use.
        /// </remarks>
        public OptionalParamValue value
        { get; set; }


        /// <summary>
        /// the inner value, the actual data of an optional parameter
        /// </summary>
        /// <returns></returns>
        public object GetElement()
        {
            // This requires value to be non-null. Every public constructor sets it.
            return this.value.GetElement();            
        }

        public void SetIntegerData(long lValue)
        {
            this.value.SetIntegerData(lValue);
        }
        public void SetBinaryData(byte[] byteValue)
        {
            this.value.SetBinaryData(byteValue);            
        }
        public void SetStringData(string sValue)
        {
            this.value.SetStringData(sValue);            
        }

        internal ENetASNLibV4.AsnOptionalParam GetAsnObject()
        {
            // The key is passed as a plain string and the value is converted by
            // OptionalParamValue.
            return new ENetASNLibV4.AsnOptionalParam(this.skey, value.GetAsnObject());
        }

        // Dummy ctor
        private OptionalParam()
        {
        }

        // create from asn1 native type
        public OptionalParam(ENetASNLibV4.AsnOptionalParam asnOptionalParam)
        {
            this.skey = asnOptionalParam.key.mValue;
            m_Log.Trace("ctor(AsnOptionalParam=({0})]",this.skey);
            // The key is logged before the value is converted, so a failure in the conversion
            // still leaves the key in the trace.
            this.value = new OptionalParamValue(asnOptionalParam.value_);
        }

        /// <summary>
        /// Create a string type optional parameter.
        /// </summary>
        /// <param name="skey">The key which is unique in on object</param>
        /// <param name="svalue">The value as string.</param>
        public OptionalParam(string skey, string svalue)
        {
            this.skey = skey;
            m_Log.Trace("ctor(key=({0}),stringValue=({1})]", this.skey, svalue);
            this.value = new OptionalParamValue();
            this.value.SetStringData(svalue);
        }

        /// <summary>
        /// create a new OptionalParam object.
        /// </summary>
        /// <param name="skey">The key which is unique in on object</param>
        /// <param name="lvalue">The value as integer (32/64 bit)</param>
        public OptionalParam(string skey, long lvalue)
        {
            this.skey = skey;
            m_Log.Trace("ctor(key=({0}),longValue=({1})]", this.skey, lvalue);
            this.value = new OptionalParamValue();
            this.value.SetIntegerData(lvalue);
        }

        /// <summary>
        /// create new OptionalParam object
        /// </summary>
        /// <param name="skey">The key which is unique in on object</param>
        /// <param name="binaryValue">The data as binary value</param>
        /// <remarks>The use of binary data could cause heavy work on sql databases with this management api</remarks>
        public OptionalParam(string skey, byte[] binaryValue)
        {
            string hashBinary = String.Empty;
            this.skey = skey;
            // Only an MD5 hash of the bytes is logged, in lowercase and trimmed, never the bytes
            // themselves. Null data logs an empty string.
            if (binaryValue != null)
            {
                hashBinary = Jallavik.Shared.Common.StringManipulation.ToLowerTrimmedString(
                    Jallavik.Shared.Common.StringManipulation.ToMD5Hash(binaryValue), false);
            }

            m_Log.Trace("ctor(key=({0}),binary={1})]", this.skey, hashBinary);

            this.value = new OptionalParamValue();
            // Null binary data is passed on unchanged.
            this.value.SetBinaryData(binaryValue);
        }

        /// <summary>
        /// clone method to supply with a deep copy of this instance.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // The private constructor is used here so that no value is created before the clone's
            // value is assigned.
            OptionalParam ret = new OptionalParam();
            // This requires skey to be non-null. Because strings are immutable, sharing the
            // instance has the same effect as copying it.
            ret.skey = (string)this.skey.Clone();
            ret.value = (OptionalParamValue)this.value.Clone();
            return ret;
        }
    }


}
