/*
 * Identifies a call in one of three ways: by call id alone, by call id and endpoint id, or by call
 * id, endpoint id and log endpoint id. eChoiceId records which branch is in use and decides which
 * field GetAsnObject encodes and ToLogString prints; the fields of the other branches are ignored.
 * The ASN.1 constructor reads the choice tag, casts the element to the matching type and sets
 * sCallId in each known branch. The public constructors set only the field for their own branch.
 */
using System;

using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

using ENetCLRLib;

namespace UCServerConnector.Model
{
    public class AVCallOrConnection
    {
        /// <summary>
        /// The setter is private, so only the constructors choose the branch.
        /// </summary>
        public E_AV_CALLORCONNECTIONVALUE_TYPE eChoiceId { get; private set; }
        public string sCallId;
        public AVCallAndConnectionId oCallAndConnection;
        public AVCallAndLogConnectionId oCallAndLogConnectionId;

        //////////////////////////////////////////////////////////////////////
        public AVCallOrConnection(string callId)
        {
            this.eChoiceId = E_AV_CALLORCONNECTIONVALUE_TYPE.U8SCALLID;
            this.sCallId = callId;
        }

        /// <summary>
        /// sCallId stays null here. The call id for this branch is held in oCallAndConnection.
        /// </summary>
        public AVCallOrConnection(AVCallAndConnectionId oParam)
        {
            this.eChoiceId = E_AV_CALLORCONNECTIONVALUE_TYPE.CONNECTIONID;
            this.oCallAndConnection = oParam;
        }

        /// <summary>
        /// sCallId stays null here. The call id for this branch is held in oCallAndLogConnectionId.
        /// </summary>
        public AVCallOrConnection(AVCallAndLogConnectionId oParam)
        {
            this.eChoiceId = E_AV_CALLORCONNECTIONVALUE_TYPE.LOGCONNECTIONID;
            this.oCallAndLogConnectionId = oParam;
        }

        //////////////////////////////////////////////////////////////////////
        internal AVCallOrConnection(AsnAVCallOrConnection asnObject)
        {
            if (asnObject == null) { return; }
            // A tag outside the three known values is still stored, but the switch below fills no
            // field, so all three stay null.
            this.eChoiceId = (E_AV_CALLORCONNECTIONVALUE_TYPE)asnObject.ChoiceID;
            Asn1Type asnObject2 = asnObject.GetElement();

            switch ((E_AV_CALLORCONNECTIONVALUE_TYPE)asnObject.ChoiceID)
            {
            case E_AV_CALLORCONNECTIONVALUE_TYPE.U8SCALLID:
                // The element is cast to the type the tag names. If the element is of a different
                // type, the cast throws InvalidCastException.
                this.sCallId = ENetCLRLib.Common.Asn1ToString((Asn1UTF8String)asnObject2);
                this.oCallAndConnection = null;
                this.oCallAndLogConnectionId = null;
                break;
            case E_AV_CALLORCONNECTIONVALUE_TYPE.CONNECTIONID:
                AsnAVCallAndConnectionID asnCAndC = (AsnAVCallAndConnectionID)asnObject2;
                // The call id is copied up from the nested pair, so sCallId can be read whichever
                // branch was decoded.
                this.sCallId = ENetCLRLib.Common.Asn1ToString(asnCAndC.u8sCallID);
                this.oCallAndConnection = new AVCallAndConnectionId(asnCAndC);
                this.oCallAndLogConnectionId = null;
                break;
            case E_AV_CALLORCONNECTIONVALUE_TYPE.LOGCONNECTIONID:
                AsnAVCallAndLogConnectionID asnCALogC = (AsnAVCallAndLogConnectionID)asnObject2;
                this.sCallId = ENetCLRLib.Common.Asn1ToString(asnCALogC.u8sCallID);
                this.oCallAndConnection = null;
                this.oCallAndLogConnectionId = new AVCallAndLogConnectionId(asnCALogC);
                break;
            }
        }

        //////////////////////////////////////////////////////////////////////
        internal AsnAVCallOrConnection GetAsnObject()
        {
            // This stays null for an unknown choice, in which case the ASN.1 object is built with
            // a null element.
            Asn1Type asnObj = null;
            switch (this.eChoiceId)
            {
                case E_AV_CALLORCONNECTIONVALUE_TYPE.U8SCALLID:
                    asnObj = ENetCLRLib.Common.EnsureAsn1String(this.sCallId);
                    break;
                case E_AV_CALLORCONNECTIONVALUE_TYPE.CONNECTIONID:
                    // This branch requires oCallAndConnection to be set, and the log-connection
                    // branch likewise requires oCallAndLogConnectionId.
                    asnObj = this.oCallAndConnection.GetAsnObject();
                    break;
                case E_AV_CALLORCONNECTIONVALUE_TYPE.LOGCONNECTIONID:
                    asnObj = this.oCallAndLogConnectionId.GetAsnObject();
                    break;
            }

            // The enum value is narrowed to a byte to become the ASN.1 choice tag, which reverses
            // the cast made in the ASN.1 constructor.
            AsnAVCallOrConnection asnObject = new AsnAVCallOrConnection((byte)this.eChoiceId, asnObj);
            return asnObject;
        }

        //////////////////////////////////////////////////////////////////////
        internal string ToLogString()
        {
            // The result stays empty for an unknown choice.
            string s = String.Empty;
            switch (this.eChoiceId)
            {
                case E_AV_CALLORCONNECTIONVALUE_TYPE.U8SCALLID:
                    s = String.Format("[CallId={0}]", this.sCallId);
                    break;
                case E_AV_CALLORCONNECTIONVALUE_TYPE.CONNECTIONID:
                    // For example, call id "c1" with endpoint "e7" gives "[CallEndpointId=c1/e7]".
                    // This reads the nested object, not sCallId.
                    s = String.Format("[CallEndpointId={0}/{1}]",
                        this.oCallAndConnection.sCallId,
                        this.oCallAndConnection.sEndpointId);
                    break;
                case E_AV_CALLORCONNECTIONVALUE_TYPE.LOGCONNECTIONID:
                    s = String.Format("[CallLogEndpointId={0}/{1}/{2}]",
                        this.oCallAndLogConnectionId.sCallId,
                        this.oCallAndLogConnectionId.sEndpointId,
                        this.oCallAndLogConnectionId.sLogEndpointId);
                    break;
            }
            return s;
        }

        //////////////////////////////////////////////////////////////////////
        public override string ToString()
        {
            // For example, a call-id-only value gives "AVCallOrConnection [eChoiceId=U8SCALLID]
            // [Id=[CallId=c1]]".
            String s = String.Format("AVCallOrConnection [eChoiceId={0}] [Id={1}]",
                this.eChoiceId,
                this.ToLogString());
            return s;
        }
        //////////////////////////////////////////////////////////////////////
    }
}
