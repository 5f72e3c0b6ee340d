/*
 * Converts call data received as an ASN.1 structure into a model that extends CtiCallInformation
 * with privacy, charging, contact-change id, current number and presence state, and copies such
 * models. The ASN.1 constructor takes each wrapped flag and number from its mValue and turns each
 * UTF-8 field into a string through Common.Asn1ToString. Clone goes through the copy constructor,
 * so a copy keeps both the inherited fields and the five added here.
 */
using ENetCLRLib;
using ENetASNLibV4;

namespace UCServerConnector.Model
{
    /// <summary>
    /// Public class represents ContactCallInformation structure
    /// </summary>
    public class ContactCallInformation : CtiCallInformation
    {
        public bool bPrivate;
        public string sCharging;
        public string sContactChangedId;
        public string sCurrentNumberSC;
        public long lPresenceState;

        public ContactCallInformation() : base() { }

        /// <summary>
        /// Copy constructor behind Clone: base(callInformation) copies the inherited fields, and
        /// this body adds the five fields declared in this class.
        /// </summary>
        internal ContactCallInformation(ContactCallInformation callInformation) : base(callInformation)
        {
            this.bPrivate = callInformation.bPrivate;
            this.lPresenceState = callInformation.lPresenceState;
            this.sCharging = callInformation.sCharging;
            this.sContactChangedId = callInformation.sContactChangedId;
            this.sCurrentNumberSC = callInformation.sCurrentNumberSC;
        }

        /// <summary>
        /// Widens a plain CtiCallInformation. The added fields other than sCurrentNumberSC keep
        /// their defaults (false, 0 or null), and sCurrentNumberSC takes the remote number so both
        /// numbers agree.
        /// </summary>
        public ContactCallInformation(CtiCallInformation callInformation) : base(callInformation)
        {
            this.sCurrentNumberSC = callInformation.sRemoteNumberSC;
        }

        /// <summary>
        /// Runs the parameterless base constructor first, so inherited fields not assigned below
        /// keep whatever that constructor gives them.
        /// </summary>
        internal ContactCallInformation(AsnContactCallInformation CallInformation)
        {
            this.bConferenceCtlr = CallInformation.bConferenceCtlr.mValue;
            this.bInternal = CallInformation.bInternal.mValue;
            this.bOutbound = CallInformation.bOutbound.mValue;
            this.bPrivate = CallInformation.bPrivate.mValue;
            this.lCallRecordingState = CallInformation.iCallRecordingState.mValue;
            this.lCallState = CallInformation.iCallState.mValue;
            this.lPresenceState = CallInformation.iPresenceState.mValue;
            this.lDisconnectedReason = CallInformation.iDisconnectedReason.mValue;
            this.lFeatures = CallInformation.iFeatures.mValue;
            
            this.optionalParams = new Model.OptionalParameters(CallInformation.optionalParams);

	        // The remote contact is optional in the ASN.1 structure. When it is null,
	        // pRemoteContact is left unassigned rather than given an empty contact.
	        if (CallInformation.pRemoteContact != null)
            {
                this.pRemoteContact = new Model.NetDatabaseContact(null, CallInformation.pRemoteContact);
            }
            this.sRedirectingNumber = Common.Asn1ToString(CallInformation.pu8sRedirectingNumber);
            this.sCharging = Common.Asn1ToString(CallInformation.u8sCharging);
            this.sConnectionID = Common.Asn1ToString(CallInformation.u8sConnectionID);
            this.sContactChangedId = Common.Asn1ToString(CallInformation.u8sContactChangedId);
            this.sCurrentNumberSC = Common.Asn1ToString(CallInformation.u8sCurrentNumberSC);
            this.sLinePhoneNumber = Common.Asn1ToString(CallInformation.u8sLinePhoneNumber);
            // The remote number is set from the current number here, the reverse of the link the
            // CtiCallInformation constructor makes.
            this.sRemoteNumberSC = this.sCurrentNumberSC;
        }

        /// <summary>
        /// Overrides the base Clone so that a clone stays a ContactCallInformation and keeps its
        /// extra fields.
        /// </summary>
        public override object Clone()
        {
            return new ContactCallInformation(this);
        }
    }
}
