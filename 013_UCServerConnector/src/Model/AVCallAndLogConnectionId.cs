/*
 * Holds a call id, an endpoint id and a log endpoint id, and converts all three to and from
 * AsnAVCallAndLogConnectionID. It is one of the branches of AVCallOrConnection.
 */
using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace UCServerConnector.Model
{
    public class AVCallAndLogConnectionId
    {
        public string sCallId;
        public string sEndpointId;
        public string sLogEndpointId;

        public AVCallAndLogConnectionId()
        {
        }

        /// <summary>
        /// A null source leaves all three ids null.
        /// </summary>
        internal AVCallAndLogConnectionId(AsnAVCallAndLogConnectionID asnObject)
        {
            if (asnObject == null) { return; }
            this.sCallId = ENetCLRLib.Common.Asn1ToString(asnObject.u8sCallID);
            this.sEndpointId = ENetCLRLib.Common.Asn1ToString(asnObject.u8sEndpointID);
            this.sLogEndpointId = ENetCLRLib.Common.Asn1ToString(asnObject.u8sLogEndpointID);
        }

        /// <summary>
        /// A new ASN.1 object is built on every call, and each string is converted separately.
        /// </summary>
        internal AsnAVCallAndLogConnectionID GetAsnObject()
        {
            AsnAVCallAndLogConnectionID asnObject = new AsnAVCallAndLogConnectionID();
            asnObject.u8sCallID = ENetCLRLib.Common.EnsureAsn1String(this.sCallId);
            asnObject.u8sEndpointID = ENetCLRLib.Common.EnsureAsn1String(this.sEndpointId);
            asnObject.u8sLogEndpointID = ENetCLRLib.Common.EnsureAsn1String(this.sLogEndpointId);
            return asnObject;
        }
    }
}
