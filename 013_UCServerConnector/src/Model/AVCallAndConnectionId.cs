/*
 * Pairs a call id with an endpoint id and converts the pair to and from AsnAVCallAndConnectionID.
 * ToString gives a bracketed form for logs.
 */
using System;

using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

using ENetCLRLib;


namespace UCServerConnector.Model
{
    public class AVCallAndConnectionId
    {
        public string sCallId;
        public string sEndpointId;

        public AVCallAndConnectionId()
        {
        }

        /// <summary>
        /// A null source leaves both ids null.
        /// </summary>
        internal AVCallAndConnectionId(AsnAVCallAndConnectionID asnObject)
        {
            if (asnObject == null) { return; }
            this.sCallId = ENetCLRLib.Common.Asn1ToString(asnObject.u8sCallID);
            this.sEndpointId = ENetCLRLib.Common.Asn1ToString(asnObject.u8sEndpointID);
        }

        /// <summary>
        /// A new ASN.1 object is built on every call, and both strings pass through
        /// EnsureAsn1String.
        /// </summary>
        internal AsnAVCallAndConnectionID GetAsnObject()
        {
            AsnAVCallAndConnectionID asnObject = new AsnAVCallAndConnectionID();
            asnObject.u8sCallID = ENetCLRLib.Common.EnsureAsn1String(this.sCallId);
            asnObject.u8sEndpointID = ENetCLRLib.Common.EnsureAsn1String(this.sEndpointId);
            return asnObject;
        }

        public override String ToString()
        {
            String result = String.Format("AVCallAndConnectionId [CallId={0}] [EndpointId={1}]",
                this.sCallId, this.sEndpointId);
            return result;
        }
    }
}
