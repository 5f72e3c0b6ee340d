using System;
using System.Collections.Generic;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace UCServerConnector.Model
{
       ///<summary>Propriatary data structure used with with the <c>notifyLineForwardState</c> notification. This notification contains the line forward state change that has been generated on a telephony device of the UCServer.</summary>
        /// <remarks>All data in this structure are required</remarks>
    public class NotifyLineForwardStateArgument
    {
        ///<summary>Numeric value of the <see cref="E_CONTACT_FEATURE_SET"/> enumeration.</summary>
        public long lContactFeatureSet;
            
        ///<summary>Numeric value of the <see cref="E_PRESENCE_STATE"/></summary>
        public long lPresenceState;

        private OptionalParameters optionalParams;

        ///<summary>User id.</summary>
        public string sContactID;

        ///<summary>String containing the internal number of the user</summary>
        public string sLinenumber;

        ///<summary>A list of all options and target to which the line of the user has been forwarded</summary>
        public List<LineForward> lineForwards = new List<LineForward>();

        /// <summary>
        /// The argument must really be an AsnNotifyLineForwardStateArgument; any other type throws
        /// InvalidCastException at the first cast.
        /// </summary>
        internal NotifyLineForwardStateArgument(AsnContactPhoneForwardStateChangedArgument argument)
        {
            lContactFeatureSet = ((AsnNotifyLineForwardStateArgument)argument).iContactFeatureSet.mValue;
            lPresenceState = ((AsnNotifyLineForwardStateArgument)argument).iPresenceState.mValue;
            sContactID = Common.Asn1ToString(((AsnNotifyLineForwardStateArgument)argument).u8sContactID);
            sLinenumber = Common.Asn1ToString(((AsnNotifyLineForwardStateArgument)argument).u8sLinenumber);
            // A missing forwards sequence, or one without elements, leaves lineForwards empty.
            if ((((AsnNotifyLineForwardStateArgument)argument).seqLineForwards != null) && (((AsnNotifyLineForwardStateArgument)argument).seqLineForwards.elements != null))
            {
                foreach (AsnLineForward asnLineForward in ((AsnNotifyLineForwardStateArgument)argument).seqLineForwards.elements)
                {
                    lineForwards.Add(new LineForward(asnLineForward));
                }
            }
            
            optionalParams = new OptionalParameters(((AsnNotifyLineForwardStateArgument)argument).optionalParams);
        }
    }

}
