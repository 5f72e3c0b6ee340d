/*
 * Carries a call state change: call id, a numeric state with an enum view, source and target
 * endpoints and URIs, and the list of parties. It converts to and from the generated ASN.1
 * argument, and each party is converted through AVCallParty in both directions.
 */
using System;
using System.Collections.Generic;

using ENetASNLibV4;

using ENetCLRLib;

namespace UCServerConnector.Model
{
    public class AVCallStateChangedArgument
    {
        internal OptionalParameters optionalParams;
        public string sCallId;
        public long lCallState;
        public AVEndpointId endpointIdFrom;
        public AVEndpointId endpointIdTo;
        public string sUriFrom;
        public string sUriTo;
        /// <summary>
        /// After the ASN.1 constructor runs with a non-null source, this list is always non-null.
        /// </summary>
        public List<AVCallParty> parties;

        /// <summary>
        /// This is a plain cast with no range check, so an unknown state number reads back as an
        /// undefined enum value.
        /// </summary>
        public E_AV_CALLSTATE eCallState
        {
            get
            {
                return (E_AV_CALLSTATE)this.lCallState;
            }
            set
            {
                this.lCallState = (long)value;
            }
        }

        //////////////////////////////////////////////////////////////////////
        public AVCallStateChangedArgument()
        {
        }

        internal AVCallStateChangedArgument(ENetASNLibV4.AsnAVCallStateChangedArgument asnArgument)
        {
            if (asnArgument == null) { return; }
            this.lCallState = asnArgument.callState.mValue;
            this.sCallId = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sCallID);
            this.endpointIdFrom = new AVEndpointId(asnArgument.endpointIDFrom);
            this.endpointIdTo = new AVEndpointId(asnArgument.endpointIDTo);
            this.sUriFrom = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriFrom);
            this.sUriTo = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sUriTo);
            this.parties = new List<AVCallParty>();
            // A missing party list and a list with no elements both give an empty parties list.
            if (asnArgument.parties != null && asnArgument.parties.elements != null)
            {
                for (int i = 0; i < asnArgument.parties.elements.Length; i++)
                {
                    // Parties keep the order they have in the ASN.1 array.
                    AVCallParty avParty = new AVCallParty(asnArgument.parties.elements[i]);
                    this.parties.Add(avParty);
                }
            }
            this.optionalParams = new OptionalParameters(asnArgument.optionalParams);
        }

        internal ENetASNLibV4.AsnAVCallStateChangedArgument GetAsnObject()
        {
            ENetASNLibV4.AsnAVCallStateChangedArgument asnObject = new ENetASNLibV4.AsnAVCallStateChangedArgument();
            asnObject.callState = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lCallState);
            // Both endpoint ids must be non-null, because their GetAsnObject is called without a
            // check.
            asnObject.endpointIDFrom = this.endpointIdFrom.GetAsnObject();
            asnObject.endpointIDTo = this.endpointIdTo.GetAsnObject();
            asnObject.u8sUriFrom = ENetCLRLib.Common.EnsureAsn1String(this.sUriFrom);
            asnObject.u8sUriTo = ENetCLRLib.Common.EnsureAsn1String(this.sUriTo);
            asnObject.u8sCallID = ENetCLRLib.Common.EnsureAsn1String(this.sCallId);

            asnObject.parties = null;
            // A null parties list and an empty one both encode as a zero-length list, so the ASN.1
            // object always carries a parties list. For example, three parties allocate a list of
            // size 3 and fill elements 0 to 2 in order.
            if (this.parties != null && this.parties.Count > 0)
            {
                asnObject.parties = new AsnAVCallPartyList(parties.Count);
                for (int i = 0; i < this.parties.Count; i++)
                {
                    asnObject.parties.elements[i] = this.parties[i].GetAsnObject();
                }
            }
            else
            {
                asnObject.parties = new AsnAVCallPartyList(0);
            }

            // When optionalParams is null, the ASN.1 object keeps its own default for that member.
            if (this.optionalParams != null)
            {
                asnObject.optionalParams = this.optionalParams.GetAsnObject();
            }
            return asnObject;
        }
    }
}
