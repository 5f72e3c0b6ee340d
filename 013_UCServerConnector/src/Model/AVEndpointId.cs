/*
 * Holds an endpoint identifier and maps it both ways to the ASN.1 choice type AsnAVEndpointID. The
 * choice tag decides the form: either a single endpoint string, or a pair of endpoint and log
 * endpoint strings. The public constructor picks the tag from whether a log endpoint id was given.
 * The internal constructor reads the tag and element from a decoded ASN.1 object. GetAsnObject
 * rebuilds the choice from the stored tag and strings.
 */
using ENetCLRLib;
using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    public class AVEndpointId
    {
        public string sEndpointId;
        public string sLogEndpointId;

        /// <summary>
        /// Choice tag shared by both constructors and GetAsnObject; it is private, so only a
        /// constructor decides which ASN.1 form is encoded later.
        /// </summary>
        E_AV_ENDPOINTIDVALUE_TYPE eChoiceId;

        public AVEndpointId(string endpointId, string logEndpointId)
        {
            // A null, empty or whitespace-only log id selects the single-string form; e.g. ("a", "
            // ") yields U8SENDPOINTID and leaves sLogEndpointId null.
            if (string.IsNullOrWhiteSpace(logEndpointId))
            {
                eChoiceId = E_AV_ENDPOINTIDVALUE_TYPE.U8SENDPOINTID;

                sEndpointId = endpointId;
            }
            else
            {
                eChoiceId = E_AV_ENDPOINTIDVALUE_TYPE.LOGENDPOINTID;

                sEndpointId = endpointId;
                sLogEndpointId = logEndpointId;
            }
        }

        internal AVEndpointId(AsnAVEndpointID asnObject)
        {
            // A null input leaves both strings null and eChoiceId at the enum's default (zero)
            // value.
            if (asnObject == null) return;

            // The ASN.1 choice number is cast straight to the enum, so the two must share
            // numbering; a tag matching neither case leaves both strings null.
            eChoiceId = (E_AV_ENDPOINTIDVALUE_TYPE)asnObject.ChoiceID;
            Asn1Type element = asnObject.GetElement();

            switch (eChoiceId)
            {
                case E_AV_ENDPOINTIDVALUE_TYPE.U8SENDPOINTID:
                    sEndpointId = ENetCLRLib.Common.Asn1ToString((Asn1UTF8String)element);
                    sLogEndpointId = null;
                    break;
                case E_AV_ENDPOINTIDVALUE_TYPE.LOGENDPOINTID:
                    AsnAVLogEndpointID asnAVLogEndpointID = (AsnAVLogEndpointID)element;
                    sEndpointId = ENetCLRLib.Common.Asn1ToString(asnAVLogEndpointID.u8sEndpointID);
                    sLogEndpointId = ENetCLRLib.Common.Asn1ToString(asnAVLogEndpointID.u8sLogEndpointID);
                    break;

            }
        }

        internal AsnAVEndpointID GetAsnObject()
        {
            AsnAVEndpointID endpointIdObject;

            Asn1Type element = null;

            switch (eChoiceId)
            {
                case E_AV_ENDPOINTIDVALUE_TYPE.U8SENDPOINTID:
                    element = ENetCLRLib.Common.EnsureAsn1String(sEndpointId);
                    break;

                case E_AV_ENDPOINTIDVALUE_TYPE.LOGENDPOINTID:
                    element = new AsnAVLogEndpointID(sEndpointId, sLogEndpointId);
                    break;
            }

           
            // If eChoiceId matches neither case, element is still null here and the choice is
            // built with a null element.
            endpointIdObject = new AsnAVEndpointID((byte)eChoiceId, element);

            return endpointIdObject;
        }

        public override string ToString()
        {
            string str = string.Format("AVEndpointId [EndpointId={0}] [LogEndpointId={1}]", sEndpointId, sLogEndpointId);
            return str;
        }
    }
}
