/*
 * Wraps one received AsnCtiCallFeature. The feature value arrives as a long and callfeatures
 * exposes it as E_CTI_CALLFEATURES by a plain cast. The connection ID and optional parameters are
 * converted alongside it.
 */
namespace UCServerConnector.Model
{
    using System.Net.Sockets;
    using ENetASNLibV4;
    using NLog;
    using ENetCLRLib;

    public class CtiCallFeature
    {
        public long lCallFeatures;
        public string sConnectionID;
		internal OptionalParameters optionalParams;

        public E_CTI_CALLFEATURES callfeatures
        {
            get
            {
                return (E_CTI_CALLFEATURES)lCallFeatures;
            }
        }

        public CtiCallFeature() { }

        internal CtiCallFeature( AsnCtiCallFeature asnCtiCallFeature )
        {
            lCallFeatures = asnCtiCallFeature.iFeatures.mValue;
            sConnectionID = ENetCLRLib.Common.Asn1ToString(asnCtiCallFeature.u8sConnectionID);
			optionalParams = new OptionalParameters( asnCtiCallFeature.optionalParams );
        }
    }
}
