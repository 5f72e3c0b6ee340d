/*
 * Carries the arguments of a make-call request and converts them to and from the ASN.1
 * AsnAVMakeCallArgument message. The public constructor leaves every field at its default for the
 * caller to fill. The internal constructor copies a decoded message field by field, and
 * GetAsnObject builds a new message from the current fields, passing nested new-call and optional
 * parameters through their own types.
 */
using ENetCLRLib;

using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    public class AVMakeCallArgument
    {
        internal OptionalParameters optionalParams;
        public long lCallType;
        /// <summary>
        /// Enum view over lCallType; getter and setter both work on the same long, so setting
        /// either one changes the other.
        /// </summary>
        public E_AV_CALLTYPE eCallType
        {
            get { return (E_AV_CALLTYPE)lCallType; }
            set { lCallType = (long)value; }
        }
        public string sLogEndpointId;
        public string sUriFrom;
        public string sUriTo;
        public string sContentType;
        public byte[] bodyData;
        public CtiNewCallParams newCallParams;

        public AVMakeCallArgument() { }

        internal AVMakeCallArgument(AsnAVMakeCallArgument asnArgument) 
		{
			// A null message leaves every field at its default, including a null optionalParams.
			if (asnArgument == null) return;

			lCallType = asnArgument.callType.mValue;
            sLogEndpointId = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sLogEndpointID);
            sUriFrom = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriFrom);
            sUriTo = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriTo);
            sContentType = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sContentType);
			bodyData = asnArgument.u8sBody.mValue;
            // newCallParams is created only when the message carries them; optionalParams is
            // constructed whether or not the message's value is null.
            if (asnArgument.newCallParams != null) newCallParams = new CtiNewCallParams(asnArgument.newCallParams);
            optionalParams = new OptionalParameters(asnArgument.optionalParams);
		}

        internal AsnAVMakeCallArgument GetAsnObject()
        {
            AsnAVMakeCallArgument makeCallObject = new AsnAVMakeCallArgument();
            makeCallObject.callType = new Asn1Integer(lCallType);
            makeCallObject.u8sLogEndpointID = ENetCLRLib.Common.EnsureAsn1String(sLogEndpointId);
            makeCallObject.u8sUriFrom = ENetCLRLib.Common.EnsureAsn1String(sUriFrom);
            makeCallObject.u8sUriTo = ENetCLRLib.Common.EnsureAsn1String(sUriTo);
            makeCallObject.u8sContentType = ENetCLRLib.Common.EnsureAsn1String(sContentType);
            makeCallObject.u8sBody = new Asn1OctetString(bodyData);

            // Nested members are written only when present, so an object made with the public
            // constructor sends no new-call or optional parameters.
            if (newCallParams != null) makeCallObject.newCallParams = newCallParams.GetAsnObject();
            if (optionalParams != null) makeCallObject.optionalParams = optionalParams.GetAsnObject();

            return makeCallObject;
        }
    }
}
