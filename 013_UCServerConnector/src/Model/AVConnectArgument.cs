/*
 * Holds an AV connect request: call id, a numeric call type with an enum view, the connected
 * endpoint, the target endpoint and URI, content type and body bytes. It converts to and from the
 * generated ASN.1 argument.
 */
using ENetASNLibV4;

namespace UCServerConnector.Model
{
    public class AVConnectArgument
    {
        internal OptionalParameters optionalParams;
        public string sCallId;
        public long lCallType;
        public AVEndpointId connectedEndpointId;
        public AVEndpointId endpointIdTo;
        public string sUriTo;
        public string sContentType;
        public byte[] bodyData;

        /// <summary>
        /// This is a plain cast both ways with no range check, and lCallType holds the actual
        /// value.
        /// </summary>
        public E_AV_CALLTYPE eCallType
        {
            get
            {
                return (E_AV_CALLTYPE)this.lCallType;
            }
            set
            {
                this.lCallType = (long)value;
            }
        }

        //////////////////////////////////////////////////////////////////////
        public AVConnectArgument()
        {
        }

        internal AVConnectArgument(ENetASNLibV4.AsnAVConnectArgument asnArgument)
        {
            // A null source leaves every field at its default.
            if (asnArgument == null) { return; }
            this.lCallType = asnArgument.callType.mValue;
            this.sCallId = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sCallID);
            // The connected endpoint is read from connectedEndPointID, which is separate from the
            // target endpoint.
            this.connectedEndpointId = new AVEndpointId(asnArgument.connectedEndPointID);
            this.endpointIdTo = new AVEndpointId(asnArgument.endpointIDTo);
            this.sUriTo = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriTo);
            this.sContentType = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sContentType);
            // bodyData is the octet string's own array, assigned by reference.
            this.bodyData = asnArgument.u8sBody.mValue;
            this.optionalParams = new OptionalParameters(asnArgument.optionalParams);
        }

        /// <summary>
        /// connectedEndpointId and endpointIdTo must both be set, because their GetAsnObject is
        /// called without a check.
        /// </summary>
        internal ENetASNLibV4.AsnAVConnectArgument GetAsnObject()
        {
            ENetASNLibV4.AsnAVConnectArgument asnObject = new ENetASNLibV4.AsnAVConnectArgument();
            asnObject.callType = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lCallType);
            asnObject.u8sCallID = ENetCLRLib.Common.EnsureAsn1String(this.sCallId);
            asnObject.connectedEndPointID = this.connectedEndpointId.GetAsnObject();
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
