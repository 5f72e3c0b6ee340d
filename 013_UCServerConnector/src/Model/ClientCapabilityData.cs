/*
 * Holds one contact's client capabilities: a normalized contact id and an optional XML document.
 * It can be built from either of two ASN.1 types that carry the same fields. GetAsnObject encodes
 * it back as AsnClientCapabilities with the XML serialized to UTF-8 bytes. Clone round-trips
 * through that encoding and the matching constructor to produce a separate object.
 */
using System;
using System.Text;
using System.Xml.Linq;

using ENetCLRLib;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;

using Jallavik.Shared.Common;

namespace UCServerConnector.Model
{
    public class ClientCapabilityData : ICloneable
    {
        public string sContactID;
        public XDocument sXMLContent;

        private OptionalParameters optionalParams;

        internal ClientCapabilityData(AsnClientCapabilities asnClientCapabilities)
        {
            optionalParams = new OptionalParameters(asnClientCapabilities.optionalParams);
            // The contact id passes through ToLowerTrimmedString(false) here and in the other
            // constructor, so ids are stored in that normalized form.
            sContactID = ENetCLRLib.Common.Asn1ToString(asnClientCapabilities.u8sContactID).ToLowerTrimmedString(false);
            sXMLContent = null;
            // XML content is optional; without it sXMLContent stays null and GetAsnObject sends no
            // content.
            if (asnClientCapabilities.osXMLContent != null)
                sXMLContent = asnClientCapabilities.osXMLContent.mValue.ToXDocument();
        }

        internal ClientCapabilityData(AsnClientCapabilitiesEntry asnClientCapabilities)
        {
            optionalParams = new OptionalParameters(asnClientCapabilities.optionalParams);
            sContactID = ENetCLRLib.Common.Asn1ToString(asnClientCapabilities.u8sContactID).ToLowerTrimmedString(false);
            sXMLContent = null;
            if (asnClientCapabilities.osXMLContent != null)
                sXMLContent = asnClientCapabilities.osXMLContent.mValue.ToXDocument();
        }

        internal AsnClientCapabilities GetAsnObject()
        {
            AsnClientCapabilities asnObject = new AsnClientCapabilities();

            asnObject.u8sContactID = ENetCLRLib.Common.EnsureAsn1String(sContactID);

            // Both constructors set optionalParams, so it is non-null for any instance.
            asnObject.optionalParams = optionalParams.GetAsnObject();

            if (sXMLContent != null)
            {
                byte[] content = sXMLContent.ToByteArray(Encoding.UTF8);

                asnObject.osXMLContent = new Asn1OctetString(content);
            }
            else
            {
                asnObject.osXMLContent = null;
            }

            return asnObject;
        }

        #region ICloneable Members

        /// <summary>
        /// The copy is decoded from freshly encoded bytes, so it gets its own XDocument, and its
        /// contact id is normalized again.
        /// </summary>
        public object Clone()
        {
            AsnClientCapabilities asnClientObject = this.GetAsnObject();
            ClientCapabilityData clientCopy = new ClientCapabilityData(asnClientObject);
            return clientCopy;
        }

        #endregion
    }
}
