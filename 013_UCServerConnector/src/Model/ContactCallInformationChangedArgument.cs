using System;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace UCServerConnector.Model
{
    ///<summary>Call information changed</summary>
    public class ContactCallInformationChangedArgument
    {
        ///<summary>Attributes of one call</summary>
        public ContactCallInformation callinfo;

        ///<summary>UCServer-Identification and the sip-tel. URI of the caller</summary>
        public string sContactID;

        ///<summary>Propriatary container for data storage based on common data types</summary>
        internal OptionalParameters optionalParams;

        ///<summary>Numeric value of the <see cref="E_PRESENCE_STATE"/> enumeration</summary>
        public long lPresenceState;

        ///<summary>Creation date of this notification in UTC without timezone</summary>
        public DateTime creationDate = DateTime.UtcNow;

        /// <summary>
        /// callinfo and the presence state are read without null checks. creationDate keeps the
        /// time this object was built, not a server time.
        /// </summary>
        internal ContactCallInformationChangedArgument(AsnContactCallInformationChangedArgument argument)
        {
            callinfo = new ContactCallInformation(argument.callinfo);
            sContactID = Common.Asn1ToString(argument.contactID);
            lPresenceState = argument.iPresenceState.mValue;
            optionalParams = new OptionalParameters(argument.optionalParams);
        }
    }

}
