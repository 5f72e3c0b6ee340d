/*
 * Holds a project PIN rule decoded from its ASN.1 form, which GetAsnObject encodes back. A missing
 * project type reads as 0 and a missing private-call flag as false. Encoding writes every field.
 */
namespace UCServerConnector.Model
{
    using ENetASNLibV4;

    /// <summary>A project PIN rule of a location, attached to calls that carry a project.</summary>
    public class ProjectPinRule
    {
        public string sProjectName;
        public string sProjectPin;
        public long lProjectType;
        public string sLocationID;
        public string sUserEnteredPin;
        public string sUserEnteredUserID;
        public bool bAssociatedCallIsPrivateCall;

        internal ProjectPinRule(AsnProjectPinRule asnProjectPinRule)
        {
            sProjectName = Common.Asn1ToString(asnProjectPinRule.u8sProjectName);
            sProjectPin = Common.Asn1ToString(asnProjectPinRule.u8sProjectPin);
            // A missing type becomes 0, and re-encoding it sends 0 explicitly rather than leaving
            // the field absent.
            lProjectType = asnProjectPinRule.iProjectType == null ? 0 : asnProjectPinRule.iProjectType.mValue;
            sLocationID = Common.Asn1ToString(asnProjectPinRule.u8sLocationID);
            sUserEnteredPin = Common.Asn1ToString(asnProjectPinRule.u8sUserEnteredPin);
            sUserEnteredUserID = Common.Asn1ToString(asnProjectPinRule.u8sUserEnteredUserID);
            // A missing flag reads as false, which is the same as a call that was not marked
            // private.
            bAssociatedCallIsPrivateCall = asnProjectPinRule.bAssociatedCallIsPrivateCall != null && asnProjectPinRule.bAssociatedCallIsPrivateCall.mValue;
        }

        internal AsnProjectPinRule GetAsnObject()
        {
            // Every field is always written, including strings the caller left null, which are
            // passed through EnsureAsn1String.
            return new AsnProjectPinRule
            {
                u8sProjectName = Common.EnsureAsn1String(sProjectName),
                u8sProjectPin = Common.EnsureAsn1String(sProjectPin),
                iProjectType = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lProjectType),
                u8sLocationID = Common.EnsureAsn1String(sLocationID),
                u8sUserEnteredPin = Common.EnsureAsn1String(sUserEnteredPin),
                u8sUserEnteredUserID = Common.EnsureAsn1String(sUserEnteredUserID),
                bAssociatedCallIsPrivateCall = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(bAssociatedCallIsPrivateCall)
            };
        }
    }
}
