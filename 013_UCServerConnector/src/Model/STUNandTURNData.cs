using System;
using System.Collections.Generic;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace UCServerConnector.Model
{
    ///<summary>Represents a STUN or TURN configuration.</summary>
    public class STUNandTURNData : ICloneable
    {
        ///<summary>Numeric value of the <see cref="E_STUNandTURN_TYPE"/> enumeration indicating if it is a STUN or TURN configuration. This variable is required.</summary>
        public long lType;
        ///<summary>Username required for a authenticate at a TURN relay. Optional.</summary>
        public string sUsername;
        ///<summary>Password required for a authenticate at a TURN relay. Optional.</summary>
        public string sPassword;
        ///<summary>Time that the account data and the server address will be valid relative to UTC. This variable is required.</summary>
        public long lTTLSeconds;
        ///<summary>A list of all IP addresses or domain names of STUN or TURN servers. This variable is required.</summary>
        public List<string> URIList;
        ///<summary>Required</summary>
        private OptionalParameters optionalParams;

        ///<summary>Contains the value of the <see cref="lType"/>variable as a <see cref="E_STUNandTURN_TYPE"/>.</summary>
        public E_STUNandTURN_TYPE eType { get { return (E_STUNandTURN_TYPE)lType; } }

        #region ICloneable Members

        /// <summary>
        /// Builds the model from a decoded ASN.1 object. The type, TTL and optional parameters are
        /// read without a null check, so the ASN.1 object must carry them.
        /// </summary>
        internal STUNandTURNData(AsnConfigSTUNandTURN asnObject)
        {
            lType = asnObject.iType.mValue;
            lTTLSeconds = asnObject.iTTLSeconds.mValue;
            sUsername = Common.Asn1ToString(asnObject.u8sUsername);
            sPassword = Common.Asn1ToString(asnObject.u8sPassword);
            URIList = new List<string>();
            // A missing URI list gives an empty URIList rather than null, so callers can enumerate
            // it without a check.
            if (asnObject.listURIs != null)
            {
                foreach (Asn1UTF8String utf8String in asnObject.listURIs.elements)
                {
                    URIList.Add(Common.Asn1ToString(utf8String));
                }
            }
            // OptionalParameters is always built here, even when the ASN.1 object has none, so
            // GetAsnObject finds it non-null for instances made by this constructor.
            optionalParams = new OptionalParameters(asnObject.optionalParams);
        }

        /// <summary>
        /// Builds the wire object. URIList must not be null; an empty list encodes as a zero-length
        /// sequence.
        /// </summary>
        internal AsnConfigSTUNandTURN GetAsnObject()
        {
            AsnConfigSTUNandTURN asnObject = new AsnConfigSTUNandTURN();
            asnObject.iType = new Asn1Integer(lType);
            asnObject.iTTLSeconds = new Asn1Integer(lTTLSeconds);
            asnObject.u8sUsername = Common.EnsureAsn1String(sUsername);
            asnObject.u8sPassword = Common.EnsureAsn1String(sPassword);
            asnObject.listURIs = new UTF8StringList();
            // The array is sized up front to URIList.Count. The loop below then fills each slot by
            // index.
            asnObject.listURIs.elements = new Asn1UTF8String[URIList.Count];
            for(int iCount = 0; iCount < URIList.Count; iCount++)
            {
                string sUri = URIList[iCount];
                asnObject.listURIs.elements[iCount] = Common.EnsureAsn1String(sUri);
            }
            if (optionalParams != null)
            {
                asnObject.optionalParams = optionalParams.GetAsnObject();
            }
            return asnObject;
        }

        /// <summary>Deep copy.</summary>
        /// <returns>A deep copy of this object.</returns>
        public object Clone()
        {
            // The clone goes through an encode and decode round trip. Every field is therefore
            // rebuilt, and the clone never shares the URI list or the optional parameters with the
            // source.
            STUNandTURNData theClone = new STUNandTURNData(GetAsnObject());
            return theClone;
        }
        #endregion
    }
}
