/*
 * Represents one call party: a numeric endpoint state with an enum view, plus the endpoint id. It
 * converts to and from AsnAVCallParty.
 */
using ENetASNLibV4;

namespace UCServerConnector.Model
{
    public class AVCallParty
    {
        internal OptionalParameters optionalParams;
        public long lEndpointState;
        public AVEndpointId endpointId;

        public E_AV_CALLPARTY_STATE eEndpointState
        {
            get
            {
                return (E_AV_CALLPARTY_STATE)this.lEndpointState;
            }
            set
            {
                this.lEndpointState = (long)value;
            }
        }

        public AVCallParty(AVEndpointId avEndpointId)
        {
            // A null endpoint returns before the state is set, so lEndpointState stays 0 rather
            // than AV_UNKNOWN and endpointId stays null.
            if (avEndpointId == null) { return; }
            this.endpointId = avEndpointId;
            this.eEndpointState = E_AV_CALLPARTY_STATE.AV_UNKNOWN;
        }

        internal AVCallParty(AsnAVCallParty asnObject)
        {
            if (asnObject == null) { return; }
            this.lEndpointState = asnObject.endPointState.mValue;
            this.endpointId = new AVEndpointId(asnObject.endpointID);
            // optionalParams gets a new empty instance instead of being read from the ASN.1
            // object, and GetAsnObject does not write it back.
            this.optionalParams = new OptionalParameters();
        }

        internal AsnAVCallParty GetAsnObject()
        {
            AsnAVCallParty asnObject = new AsnAVCallParty();
            asnObject.endPointState = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lEndpointState);
            // endpointId must be set, because its GetAsnObject is called without a check.
            asnObject.endpointID = this.endpointId.GetAsnObject();

            return asnObject;
        }
    }
}
