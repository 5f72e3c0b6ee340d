/*
 * Carries options for placing a new call (a project PIN rule, a hide-caller-id flag, an optional
 * remote contact and optional parameters) and converts them to and from AsnCtiNewCallParams. Clone
 * encodes to ASN.1 and decodes the result into a new instance, so the copy shares no nested
 * objects with the source.
 */
using System;

using ENetCLRLib;

using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    public class CtiNewCallParams : ICloneable
    {
        public ProjectPinRule projectPinRule;
        public bool bHideMyCallerId;
        public NetDatabaseContact remoteContact;
        internal OptionalParameters optionalParams;

        public CtiNewCallParams() { }

        internal CtiNewCallParams(AsnCtiNewCallParams asnObject)
        {
            // A null message leaves every member unset.
            if (asnObject == null) return;

            projectPinRule = new ProjectPinRule(asnObject.projectPinRule);
            bHideMyCallerId = asnObject.bHideMyCallerID.mValue;
            if (asnObject.asnRemoteContact != null) remoteContact = new NetDatabaseContact(null, asnObject.asnRemoteContact);
            optionalParams = new OptionalParameters(asnObject.optionalParams);
        }

        internal AsnCtiNewCallParams GetAsnObject()
        {
            AsnCtiNewCallParams newCallObject = new AsnCtiNewCallParams();
            // projectPinRule is read without a check, so it must be set before encoding or
            // cloning.
            newCallObject.projectPinRule = projectPinRule.GetAsnObject();
            newCallObject.bHideMyCallerID = new Asn1Boolean(bHideMyCallerId);
            if (remoteContact != null) newCallObject.asnRemoteContact = remoteContact.GetAsnObject();
            if (optionalParams != null) newCallObject.optionalParams = optionalParams.GetAsnObject();

            return newCallObject;
        }

        public object Clone()
        {
            CtiNewCallParams obj = new CtiNewCallParams(this.GetAsnObject());
            return obj;
        }
    }
}
