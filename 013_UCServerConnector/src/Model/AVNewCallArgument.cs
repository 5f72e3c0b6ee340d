/*
 * Maps a new-call message between the model and the ASN.1 AsnAVNewCallArgument in both directions.
 * The internal constructor decodes a received message, turning nested ASN.1 parts into
 * AVCallAndConnectionId, AVEndpointId, CtiNewCallParams and OptionalParameters objects.
 * GetAsnObject encodes the current fields into a fresh message. With no public constructor,
 * instances come only from decoded messages.
 */
using ENetCLRLib;

using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    public class AVNewCallArgument
    {
        internal OptionalParameters optionalParams;
        public long lCallType;
        /// <summary>
        /// Enum view over lCallType; both accessors read and write the same long.
        /// </summary>
        public E_AV_CALLTYPE eCallType
        {
            get { return (E_AV_CALLTYPE)lCallType; }
            set { lCallType = (long)value; }
        }
        public AVCallAndConnectionId CallAndConnectionId;
        public AVEndpointId endpointIdFrom;
        public string sUriFrom;
        public string sUriTo;
        public string sContentType;
        public byte[] bodyData;
        public CtiNewCallParams newCallParams;

        internal AVNewCallArgument(AsnAVNewCallArgument asnArgument) 
		{
			// A null message leaves every field null or zero; GetAsnObject reads endpointIdFrom
			// without a check, so that field must be set before encoding.
			if (asnArgument == null) return;

			lCallType = asnArgument.callType.mValue;
            CallAndConnectionId = new AVCallAndConnectionId(asnArgument.callAndConnectionID);
            endpointIdFrom = new AVEndpointId(asnArgument.endpointIDFrom);
            sUriFrom = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriFrom);
            sUriTo = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriTo);
            sContentType = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sContentType);
			bodyData = asnArgument.u8sBody.mValue;
            if (asnArgument.newCallParams != null) newCallParams = new CtiNewCallParams(asnArgument.newCallParams);
            optionalParams = new OptionalParameters(asnArgument.optionalParams);
		}

        internal AsnAVNewCallArgument GetAsnObject()
        {
            AsnAVNewCallArgument newCallObject = new AsnAVNewCallArgument();
            newCallObject.callType = new Asn1Integer(lCallType);
            newCallObject.endpointIDFrom = endpointIdFrom.GetAsnObject();
            newCallObject.u8sUriFrom = ENetCLRLib.Common.EnsureAsn1String(sUriFrom);
            newCallObject.u8sUriTo = ENetCLRLib.Common.EnsureAsn1String(sUriTo);
            newCallObject.u8sContentType = ENetCLRLib.Common.EnsureAsn1String(sContentType);
            newCallObject.u8sBody = new Asn1OctetString(bodyData);

            // Nested members are encoded only when non-null, mirroring the decoding above, where
            // newCallParams is created only if present.
            if (newCallParams != null) newCallObject.newCallParams = newCallParams.GetAsnObject();
            if (optionalParams != null) newCallObject.optionalParams = optionalParams.GetAsnObject();

            return newCallObject;
        }
    }
}
