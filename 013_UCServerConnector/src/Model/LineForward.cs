/*
 * Holds one call-forwarding rule of a line (mode, controller, no-answer time, internal id,
 * destination and caller ID list), filled from an AsnLineForward or copied from another
 * LineForward. The ASN.1 constructor converts each entry of the caller ID sequence to a string in
 * order. The copy constructor clones the optional parameters but shares the caller ID array with
 * the source.
 */
using ENetCLRLib;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    /// <summary>
    /// Public class represents LineForward structure
    /// </summary>
    public class LineForward
    {
        public long lBackEndSpecific;
        public long lForwardController;
        public long lForwardMode;
        public long lInternalID;
        public long lNoAnswerTime;
        private OptionalParameters optionalParams;
        public string[] sCallerIDList;
        public string sDestination;

        /// <summary>
        /// Unlike the enum views on ContactPhoneLine, this one has a public setter, and writes go
        /// straight into lForwardMode.
        /// </summary>
        public E_LINE_FORWARD_MODE eForwardMode
        {
            get { return (E_LINE_FORWARD_MODE)lForwardMode; }
            set { lForwardMode = (long)value; }
        }


        /// <summary>
        /// optionalParams stays null here, and the copy constructor then leaves it null.
        /// </summary>
        public LineForward() { }

        public LineForward(AsnLineForward LineForward)
        {
            this.lBackEndSpecific = LineForward.iBackEndSpecific.mValue;
            this.lForwardController = LineForward.iForwardController.mValue;
            this.lForwardMode = LineForward.iForwardMode.mValue;
            this.lInternalID = LineForward.iInternalID.mValue;
            this.lNoAnswerTime = LineForward.iNoAnswerTime.mValue;
            this.optionalParams = new OptionalParameters(LineForward.optionalParams);
            // The array is sized from the ASN.1 sequence. Here u8sCallerIDList and its elements
            // must be non-null, unlike the optional parameters, which may be null. An empty
            // sequence gives an empty array.
            this.sCallerIDList = new string[LineForward.u8sCallerIDList.elements.Length];
            for (int i = 0; i < LineForward.u8sCallerIDList.elements.Length; i++)
            {
                this.sCallerIDList[i] = Common.Asn1ToString(LineForward.u8sCallerIDList.elements[i]);
            }
            this.sDestination = Common.Asn1ToString(LineForward.u8sDestination);
        }

        internal LineForward(LineForward lineForward)
        {
            this.lBackEndSpecific = lineForward.lBackEndSpecific;
            this.lForwardController = lineForward.lForwardController;
            this.lForwardMode = lineForward.lForwardMode;
            this.lInternalID = lineForward.lInternalID;
            this.lNoAnswerTime = lineForward.lNoAnswerTime;
            // optionalParams is null when the source came from the parameterless constructor,
            // hence the check before Clone.
            this.optionalParams = lineForward.optionalParams == null ? null : (OptionalParameters)lineForward.optionalParams.Clone();
            // The array reference is shared, so replacing an entry in one object's sCallerIDList
            // shows in the other.
            this.sCallerIDList = lineForward.sCallerIDList;
            this.sDestination = lineForward.sDestination;
        }
    }
}
