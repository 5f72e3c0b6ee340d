/*
 * Holds the state of one CTI call and converts it to and from the AsnCtiCallInformation wire type.
 * The internal constructor decodes a received call, GetAsnObject encodes it again, and Clone makes
 * a separate copy through the protected copy constructor. GetContactCallInformationObject projects
 * selected fields into a ContactCallInformation. Call state, call type and disconnect reason are
 * stored as longs behind casting properties, so numbers with no named enum member survive a
 * decode-encode round trip. Timestamps travel as OLE Automation doubles.
 */
namespace UCServerConnector.Model
{
    using System;
    using ENetASNLibV4;
    using ENetCLRLib;
    using NLog;

    public class CtiCallInformation : ICloneable
    {
        /// <summary>
        /// Created up front because the copy constructor and GetAsnObject both use it without a
        /// null check. A decoded instance replaces it with one built from the received parameters.
        /// </summary>
        internal OptionalParameters optionalParams = new OptionalParameters();

        /// <summary>
        /// Each contact is optional. A null contact is encoded as an absent ASN.1 field, and an
        /// absent field decodes back to null.
        /// </summary>
        public NetDatabaseContact pHoldContact;
        public NetDatabaseContact pLocalContact;
        public NetDatabaseContact pRemoteContact;
        public NetDatabaseContact pRedirectingContact;

        public long lCallRecordingState;
        public long lCallState;

        /// <summary>
        /// Plain casts in both directions with no range check: a received 7 is kept as 7 even when
        /// E_CTI_CALLSTATE has no member with that value. eCallType and eDisconnectedReason behave
        /// the same way.
        /// </summary>
        public E_CTI_CALLSTATE eCallState
        {
            get
            {
                return (E_CTI_CALLSTATE)this.lCallState;
            }
            set
            {
                this.lCallState = (long)value;
            }
        }

        public long lCallType;

        public E_CTI_CALLTYPE eCallType
        {
            get
            {
                return (E_CTI_CALLTYPE)this.lCallType;
            }
            set
            {
                this.lCallType = (long)value;
            }
        }

        public long lDisconnectedReason;

        public E_CALL_DISCONNECTED_REASON eDisconnectedReason
        {
            get
            {
                return (E_CALL_DISCONNECTED_REASON)this.lDisconnectedReason;
            }
            set
            {
                this.lDisconnectedReason = (long)value;
            }
        }

        public long lFeatures;
        public long lRemoteContactSource;

        public bool bCallerIDBlocked;
        public bool bConferenceCtlr;
        public bool bInternal;
        public bool bIsUnknownHoldContact;

        public bool bOutbound;

        /// <summary>
        /// Encoded with DateTime.ToOADate. A default DateTime has zero ticks and therefore goes out
        /// as 0.0, the OLE Automation base of midnight on 30 December 1899.
        /// </summary>
        public DateTime dateCallConnected;
        public DateTime dateCallCreated;
        public DateTime dateCallDisconnected;

        /// <summary>
        /// sHoldNumberSC and sRedirectingNumber map to optional ASN.1 strings and stay null after
        /// decoding when the server omits them. The other strings are always assigned through
        /// Asn1ToString.
        /// </summary>
        public string sHoldNumberSC;
        public string sRedirectingNumber;
        public string sConferenceCtlrID;
        public string sConnectionID;
        public string sLinePhoneNumber;
        public string sLocalNumberSC;
        public string sNote;
        public string sRemoteNumberSC;
        public string sTrackerID;

        /// <summary>
        /// Optional. It stays null when the received call carries none, and GetAsnObject then
        /// leaves the ASN.1 field unset.
        /// </summary>
        public ProjectPinRule projectPinRule;

        /// <summary>
        /// Used by the derived conference class. All fields keep their defaults except
        /// optionalParams, which its initializer has already created.
        /// </summary>
        internal CtiCallInformation() { }

        /// <summary>
        /// Copy constructor used by Clone. Contacts and optionalParams are cloned, so the copy
        /// shares no mutable references with the source. projectPinRule is copied through its
        /// encoded form, and stays null in the copy when it is null on the source.
        /// </summary>
        protected CtiCallInformation(CtiCallInformation ctiCallInformation)
        {
            // Scalar, string and DateTime fields are assigned directly. Strings are immutable, so
            // the copy cannot alter the source through them.
            bConferenceCtlr = ctiCallInformation.bConferenceCtlr;
            bInternal = ctiCallInformation.bInternal;
            bOutbound = ctiCallInformation.bOutbound;

            lCallRecordingState = ctiCallInformation.lCallRecordingState;
            lCallState = ctiCallInformation.lCallState;
            lCallType = ctiCallInformation.lCallType;
            lDisconnectedReason = ctiCallInformation.lDisconnectedReason;
            lFeatures = ctiCallInformation.lFeatures;

            sRedirectingNumber = ctiCallInformation.sRedirectingNumber;
            sConnectionID = ctiCallInformation.sConnectionID;
            sLinePhoneNumber = ctiCallInformation.sLinePhoneNumber;

            bCallerIDBlocked = ctiCallInformation.bCallerIDBlocked;
            bConferenceCtlr = ctiCallInformation.bConferenceCtlr;
            bIsUnknownHoldContact = ctiCallInformation.bIsUnknownHoldContact;
            lRemoteContactSource = ctiCallInformation.lRemoteContactSource;
            sHoldNumberSC = ctiCallInformation.sHoldNumberSC;
            sConferenceCtlrID = ctiCallInformation.sConferenceCtlrID;
            sLocalNumberSC = ctiCallInformation.sLocalNumberSC;
            sRemoteNumberSC = ctiCallInformation.sRemoteNumberSC;
            sNote = ctiCallInformation.sNote;
            sTrackerID = ctiCallInformation.sTrackerID;

            dateCallConnected = ctiCallInformation.dateCallConnected;
            dateCallCreated = ctiCallInformation.dateCallCreated;
            dateCallDisconnected = ctiCallInformation.dateCallDisconnected;

            if ( ctiCallInformation.projectPinRule != null )
            {
                projectPinRule = new ProjectPinRule( ctiCallInformation.projectPinRule.GetAsnObject() );
            }

            if ( ctiCallInformation.pRemoteContact != null )
            {
                pRemoteContact = (NetDatabaseContact) ctiCallInformation.pRemoteContact.Clone();
            }

            if (ctiCallInformation.pHoldContact != null)
            {
                pHoldContact = (NetDatabaseContact)ctiCallInformation.pHoldContact.Clone(); 
            }

            if (ctiCallInformation.pLocalContact != null)
            {
                pLocalContact = (NetDatabaseContact)ctiCallInformation.pLocalContact.Clone();
            }

            if (ctiCallInformation.pRedirectingContact != null)
            {
                pRedirectingContact = (NetDatabaseContact)ctiCallInformation.pRedirectingContact.Clone();
            }

            if (ctiCallInformation.pRemoteContact != null)
            {
                pRemoteContact = (NetDatabaseContact)ctiCallInformation.pRemoteContact.Clone();
            }
            
            // The source's optionalParams must be non-null here. The field initializer and the
            // decoding constructor both set it, so instances created by this class's constructors
            // meet that condition.
            optionalParams = (OptionalParameters) ctiCallInformation.optionalParams.Clone();
        }

        /// <summary>
        /// Decodes a received call. Booleans and integers are read from mValue without null checks,
        /// so those ASN.1 fields must be present. Contacts, projectPinRule and the two optional
        /// numbers are converted only when present and are otherwise left null.
        /// </summary>
        internal CtiCallInformation(AsnCtiCallInformation asnCtiCallInformation)
        {
            this.bCallerIDBlocked = asnCtiCallInformation.bCallerIDBlocked.mValue;
            this.bConferenceCtlr = asnCtiCallInformation.bConferenceCtlr.mValue;
            this.bInternal = asnCtiCallInformation.bInternal.mValue;
            this.bIsUnknownHoldContact = asnCtiCallInformation.bIsUnknownHoldContact.mValue;
            this.bOutbound = asnCtiCallInformation.bOutbound.mValue;
            this.lCallRecordingState = asnCtiCallInformation.iCallRecordingState.mValue;
            this.lCallState = asnCtiCallInformation.iCallState.mValue;
            this.lCallType = asnCtiCallInformation.iCallType.mValue;
            this.lDisconnectedReason = asnCtiCallInformation.iDisconnectedReason.mValue;
            this.lFeatures = asnCtiCallInformation.iFeatures.mValue;
            this.lRemoteContactSource = asnCtiCallInformation.iRemoteContactSource.mValue;
            this.optionalParams = new OptionalParameters(asnCtiCallInformation.optionalParams);

            if ( asnCtiCallInformation.projectPinRule != null )
            {
                this.projectPinRule = new ProjectPinRule( asnCtiCallInformation.projectPinRule );
            }

            if ( asnCtiCallInformation.pHoldContact != null)
            {
                pHoldContact = new NetDatabaseContact(null, asnCtiCallInformation.pHoldContact);
            }
            if (asnCtiCallInformation.pLocalContact != null)
            {
                pLocalContact = new NetDatabaseContact(null, asnCtiCallInformation.pLocalContact);
            }
            if (asnCtiCallInformation.pRedirectingContact != null)
            {
                pRedirectingContact = new NetDatabaseContact(null, asnCtiCallInformation.pRedirectingContact);
            }
            if (asnCtiCallInformation.pRemoteContact != null)
            {
                pRemoteContact = new NetDatabaseContact(null, asnCtiCallInformation.pRemoteContact);
            }
            // The two optional numbers are read with Convert.ToString on mValue rather than
            // Asn1ToString. When the ASN.1 value is absent, the field stays null rather than
            // becoming empty.
            if (asnCtiCallInformation.pu8sHoldNumberSC != null)
            {
                sHoldNumberSC = Convert.ToString(asnCtiCallInformation.pu8sHoldNumberSC.mValue);
            }

            if (asnCtiCallInformation.pu8sRedirectingNumber != null)
            {
                sRedirectingNumber = Convert.ToString(asnCtiCallInformation.pu8sRedirectingNumber.mValue);
            }
            sConferenceCtlrID = ENetCLRLib.Common.Asn1ToString(asnCtiCallInformation.u8sConferenceCtlrID);
            sConnectionID = ENetCLRLib.Common.Asn1ToString(asnCtiCallInformation.u8sConnectionID);
            sLinePhoneNumber = ENetCLRLib.Common.Asn1ToString(asnCtiCallInformation.u8sLinePhoneNumber);
            sLocalNumberSC = ENetCLRLib.Common.Asn1ToString(asnCtiCallInformation.u8sLocalNumberSC);
            sNote = ENetCLRLib.Common.Asn1ToString(asnCtiCallInformation.u8sNote);
            sRemoteNumberSC = ENetCLRLib.Common.Asn1ToString(asnCtiCallInformation.u8sRemoteNumberSC);
            sTrackerID = ENetCLRLib.Common.Asn1ToString(asnCtiCallInformation.u8sTrackerID);

            // Each timestamp is cast to Asn1Real and its double is passed to Common.FromOADate.
            // GetAsnObject writes these same fields with DateTime.ToOADate.
            dateCallConnected = Common.FromOADate(((Com.Garlabex.Asn1.Runtime.Asn1Real)asnCtiCallInformation.utcCallConnected).mValue);
            dateCallCreated = Common.FromOADate(((Com.Garlabex.Asn1.Runtime.Asn1Real)asnCtiCallInformation.utcCallCreated).mValue);
            dateCallDisconnected = Common.FromOADate(((Com.Garlabex.Asn1.Runtime.Asn1Real)asnCtiCallInformation.utcCallDisconnected).mValue);
        }

        /// <summary>
        /// Builds a new ASN.1 object on each call. Every string goes through EnsureAsn1String, null
        /// contacts become absent fields, and projectPinRule is set only when present.
        /// optionalParams must be non-null.
        /// </summary>
        public AsnCtiCallInformation GetAsnObject()
        {
            AsnCtiCallInformation asnCtiCallInformation = new AsnCtiCallInformation();
            
            asnCtiCallInformation.bCallerIDBlocked = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(this.bCallerIDBlocked);
            asnCtiCallInformation.bConferenceCtlr = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(this.bConferenceCtlr);
            asnCtiCallInformation.bInternal = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(this.bInternal);
            asnCtiCallInformation.bIsUnknownHoldContact = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(this.bIsUnknownHoldContact);
            asnCtiCallInformation.bOutbound = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(this.bOutbound);
            asnCtiCallInformation.iCallRecordingState = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lCallRecordingState);
            asnCtiCallInformation.iCallState = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lCallState);
            asnCtiCallInformation.iCallType = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lCallType);
            asnCtiCallInformation.iDisconnectedReason = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lDisconnectedReason);
            asnCtiCallInformation.iFeatures = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lFeatures);
            asnCtiCallInformation.iRemoteContactSource = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lRemoteContactSource);
            
            asnCtiCallInformation.optionalParams = this.optionalParams.GetAsnObject();

            asnCtiCallInformation.pHoldContact = (this.pHoldContact != null ? this.pHoldContact.GetAsnObject() : null);
            asnCtiCallInformation.pLocalContact = (this.pLocalContact != null ? this.pLocalContact.GetAsnObject() : null);
            asnCtiCallInformation.pRedirectingContact = (this.pRedirectingContact != null ? this.pRedirectingContact.GetAsnObject() : null);
            asnCtiCallInformation.pRemoteContact = (this.pRemoteContact != null ? this.pRemoteContact.GetAsnObject() : null);
            asnCtiCallInformation.pu8sHoldNumberSC = ENetCLRLib.Common.EnsureAsn1String(this.sHoldNumberSC);
            asnCtiCallInformation.pu8sRedirectingNumber = ENetCLRLib.Common.EnsureAsn1String(this.sRedirectingNumber);
            asnCtiCallInformation.u8sConferenceCtlrID = ENetCLRLib.Common.EnsureAsn1String(this.sConferenceCtlrID);
            asnCtiCallInformation.u8sConnectionID = ENetCLRLib.Common.EnsureAsn1String(this.sConnectionID);
            asnCtiCallInformation.u8sLinePhoneNumber = ENetCLRLib.Common.EnsureAsn1String(this.sLinePhoneNumber);
            asnCtiCallInformation.u8sLocalNumberSC = ENetCLRLib.Common.EnsureAsn1String(this.sLocalNumberSC);
            asnCtiCallInformation.u8sNote = ENetCLRLib.Common.EnsureAsn1String(this.sNote);
            asnCtiCallInformation.u8sRemoteNumberSC = ENetCLRLib.Common.EnsureAsn1String(this.sRemoteNumberSC);
            asnCtiCallInformation.u8sTrackerID = ENetCLRLib.Common.EnsureAsn1String(this.sTrackerID);

            // ToOADate counts days since 30 December 1899 and stores the time of day as a
            // fraction, so noon on 31 December 1899 becomes 1.5.
            asnCtiCallInformation.utcCallConnected = new AsnSystemTime(this.dateCallConnected.ToOADate());
            asnCtiCallInformation.utcCallCreated = new AsnSystemTime(this.dateCallCreated.ToOADate());
            asnCtiCallInformation.utcCallDisconnected = new AsnSystemTime(this.dateCallDisconnected.ToOADate());

            if ( this.projectPinRule != null )
            {
                asnCtiCallInformation.projectPinRule = this.projectPinRule.GetAsnObject();
            }

            return asnCtiCallInformation;
        }

        /// <summary>
        /// Projects this call into a ContactCallInformation. optionalParams and pRemoteContact are
        /// handed over by reference, not cloned, so later changes to either object show up in the
        /// other. lPresenceState is set to the fixed value 2, and sCurrentNumberSC takes the remote
        /// number.
        /// </summary>
        public ContactCallInformation GetContactCallInformationObject()
        {
            ContactCallInformation contactCallInformation =
                 new ContactCallInformation(this);
            contactCallInformation.bConferenceCtlr = this.bConferenceCtlr;
            contactCallInformation.bInternal = this.bInternal;
            contactCallInformation.bOutbound = this.bOutbound;
            contactCallInformation.lCallRecordingState = this.lCallRecordingState;
            contactCallInformation.lCallState = this.lCallState;
            contactCallInformation.lFeatures = this.lFeatures;
            contactCallInformation.sRedirectingNumber = this.sRedirectingNumber;
            contactCallInformation.sConnectionID = this.sConnectionID;
            contactCallInformation.sLinePhoneNumber = this.sLinePhoneNumber;
            contactCallInformation.optionalParams = this.optionalParams;
            contactCallInformation.lPresenceState = 2;
            contactCallInformation.sCharging = string.Empty;
            contactCallInformation.sContactChangedId = string.Empty;
            contactCallInformation.sCurrentNumberSC = this.sRemoteNumberSC;
            // When pRemoteContact is null, the field keeps whatever value the
            // ContactCallInformation constructor gave it.
            if ( this.pRemoteContact != null )
            {
                contactCallInformation.pRemoteContact = this.pRemoteContact;
            }
            return contactCallInformation;
        }

        /// <summary>
        /// Always builds a base CtiCallInformation through the copy constructor.
        /// CtiConferenceCallInformation does not override this method, so cloning a conference
        /// yields a copy without the member list or the cross-reference ID.
        /// </summary>
        public virtual object Clone()
        {
            return new CtiCallInformation(this);
        }
    }
}
