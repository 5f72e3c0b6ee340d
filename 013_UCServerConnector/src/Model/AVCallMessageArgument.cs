/*
 * Holds an AV call message: a numeric message type with an enum view, source and target endpoints,
 * target URI, call id, content type and body bytes. It converts to and from the generated ASN.1
 * argument.
 */
namespace UCServerConnector.Model
{
    public class AVCallMessageArgument
    {
        internal OptionalParameters optionalParams;
        public long lMessageType;
        public AVEndpointId endpointIdFrom;
        public AVEndpointId endpointIdTo;
        public string sUriTo;
        public string sCallId;
        public string sContentType;
        public byte[] bodyData;

        /// <summary>
        /// This is a plain cast in both directions with no range check. A received number outside
        /// E_AV_MESSAGETYPE reads back as an undefined enum value, and lMessageType holds the
        /// actual value.
        /// </summary>
        public E_AV_MESSAGETYPE eMessageType
        {
            get
            {
                return (E_AV_MESSAGETYPE)this.lMessageType;
            }
            set
            {
                this.lMessageType = (long)value;
            }
        }

        //////////////////////////////////////////////////////////////////////
        public AVCallMessageArgument()
        {
        }

        /// <summary>
        /// A null source leaves every field at its default.
        /// </summary>
        internal AVCallMessageArgument(ENetASNLibV4.AsnAVCallMessageArgument asnArgument)
        {
            if (asnArgument == null) { return; }
            this.lMessageType = asnArgument.messageType.mValue;
            this.endpointIdFrom = new AVEndpointId(asnArgument.endpointIDFrom);
            this.endpointIdTo = new AVEndpointId(asnArgument.endpointIDTo);
            this.sUriTo = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriTo);
            this.sCallId = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sCallID);
            this.sContentType = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sContentType);
            // bodyData is the octet string's own array, assigned by reference.
            this.bodyData = asnArgument.u8sBody.mValue;
            this.optionalParams = new OptionalParameters(asnArgument.optionalParams);
        }

        /// <summary>
        /// Both endpoint ids must be non-null, because their GetAsnObject is called without a
        /// check.
        /// </summary>
        internal ENetASNLibV4.AsnAVCallMessageArgument GetAsnObject()
        {
            ENetASNLibV4.AsnAVCallMessageArgument asnObject = new ENetASNLibV4.AsnAVCallMessageArgument();
            asnObject.messageType = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lMessageType);
            asnObject.u8sCallID = ENetCLRLib.Common.EnsureAsn1String(this.sCallId);
            asnObject.endpointIDFrom = this.endpointIdFrom.GetAsnObject();
            asnObject.endpointIDTo = this.endpointIdTo.GetAsnObject();
            asnObject.u8sUriTo = ENetCLRLib.Common.EnsureAsn1String(this.sUriTo);
            asnObject.u8sContentType = ENetCLRLib.Common.EnsureAsn1String(this.sContentType);
            asnObject.u8sBody = new Com.Garlabex.Asn1.Runtime.Asn1OctetString(this.bodyData);
 
            // When optionalParams is null, the ASN.1 object keeps its own default for that member.
            if (this.optionalParams != null)
            {
                asnObject.optionalParams = this.optionalParams.GetAsnObject();
            }

            return asnObject;
        }
    }
}
