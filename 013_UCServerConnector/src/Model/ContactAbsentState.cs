using System;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace UCServerConnector.Model
{
    ///<summary>Defines the data holder structure for the <c>ContactAbsentState</c></summary>
    public class ContactAbsentState : ICloneable
    {
        ///<summary>UserID</summary>
        public string sContactID;

        ///<summary>Numeric value of the <see cref="E_PRESENCE_STATE"/> enum</summary>
        public long lPresenceState;

        ///<summary>Propriatary container for data storage based on common data types</summary>
        internal OptionalParameters optionalParams;

        ///<summary>Message that will be presented with absent status</summary>
        public string sAbsentMessage;

        ///<summary>Reason that will be presented with the absentMessage</summary>
        public string sAbsentReason;

        ///<summary>UTC End time of the absent status</summary>
        public DateTime dateAbsentEndTime;

        ///<summary>UTC start time of the absent status</summary>
        public DateTime dateAbsentStartTime;

        /// <summary>
        /// The optional parameters are read first. The start and end times are stored as OLE
        /// Automation dates in ASN.1 reals and are converted through Common.FromOADate.
        /// </summary>
        internal ContactAbsentState(AsnContactAbsentState asnContactAbsent)
        {
            optionalParams = new OptionalParameters(asnContactAbsent.optionalParams);
            sContactID = Common.Asn1ToString(asnContactAbsent.contactID);
            lPresenceState = asnContactAbsent.iPresenceState.mValue;
            sAbsentMessage = Common.Asn1ToString(asnContactAbsent.u8sAbsentMessage);
            sAbsentReason = Common.Asn1ToString(asnContactAbsent.u8sAbsentReason);
            dateAbsentStartTime = Common.FromOADate(((Asn1Real)asnContactAbsent.utcAbsentStartTime).mValue);
            dateAbsentEndTime = Common.FromOADate(((Asn1Real)asnContactAbsent.utcAbsentEndTime).mValue);
        }

        #region ICloneable Members

        /// <summary>
        /// Used only by Clone, which fills every field itself.
        /// </summary>
        private ContactAbsentState()
        {
        }

        ///<summary> Deep copy</summary>
        ///<returns>A deep copy of this object</returns>
        public object Clone()
        {
            ContactAbsentState theClone = new ContactAbsentState();
            // string.Copy throws on null. Clone therefore expects the contact ID, message and
            // reason to be set; the constructor fills them from Common.Asn1ToString.
            theClone.sContactID = string.Copy(sContactID);
            theClone.lPresenceState = lPresenceState;
            theClone.optionalParams = (OptionalParameters) optionalParams.Clone();
            theClone.sAbsentMessage = string.Copy(sAbsentMessage);
            theClone.sAbsentReason = string.Copy(sAbsentReason);
            theClone.dateAbsentEndTime = dateAbsentEndTime;
            theClone.dateAbsentStartTime = dateAbsentStartTime;

            return theClone;
        }

        #endregion
    }
}
