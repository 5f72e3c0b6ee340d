/*
 * Holds an AV alert: call id, source and target endpoints, target URI, content type and raw body
 * bytes. It converts to and from the generated ASN.1 argument type.
 */
namespace UCServerConnector.Model
{
    public class AVAlertArgument
    {
        internal OptionalParameters optionalParams;
        public string sCallId;
        public AVEndpointId endpointIdFrom;
        public AVEndpointId endpointIdTo;
        public string sUriTo;
        public string sContentType;
        public byte[] bodyData;

        public AVAlertArgument()
        {
        }

        /// <summary>
        /// A null source leaves every field at its default. Otherwise each ASN.1 field fills one
        /// member, and bodyData takes the same byte array the octet string holds.
        /// </summary>
        internal AVAlertArgument(ENetASNLibV4.AsnAVAlertArgument asnArgument)
        {
            if (asnArgument == null) { return; }
            this.sCallId = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sCallID);
            this.endpointIdFrom = new AVEndpointId(asnArgument.endpointIDFrom);
            this.endpointIdTo = new AVEndpointId(asnArgument.endpointIDTo);
            this.sUriTo = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriTo);
            this.sContentType = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sContentType);
            this.bodyData = asnArgument.u8sBody.mValue;
            this.optionalParams = new OptionalParameters(asnArgument.optionalParams);
        }

        /// <summary>
        /// endpointIdFrom and endpointIdTo must be set before calling this, because their
        /// GetAsnObject is called without a null check. optionalParams is written only when
        /// present.
        /// </summary>
        internal ENetASNLibV4.AsnAVAlertArgument GetAsnObject()
        {
            ENetASNLibV4.AsnAVAlertArgument asnObject = new ENetASNLibV4.AsnAVAlertArgument();
            asnObject.u8sCallID = ENetCLRLib.Common.EnsureAsn1String(this.sCallId);
            asnObject.endpointIDFrom = this.endpointIdFrom.GetAsnObject();
            asnObject.endpointIDTo = this.endpointIdTo.GetAsnObject();
            asnObject.u8sUriTo = ENetCLRLib.Common.EnsureAsn1String(this.sUriTo);
            asnObject.u8sContentType = ENetCLRLib.Common.EnsureAsn1String(this.sContentType);
            asnObject.u8sBody = new Com.Garlabex.Asn1.Runtime.Asn1OctetString(this.bodyData);

            if (this.optionalParams != null)
            {
                asnObject.optionalParams = this.optionalParams.GetAsnObject();
            }

            return asnObject;
        }
    }
}
