/*
 * Represents one entry of an activities set and converts it to and from the ASN.1
 * AsnActivitiesSetEntry. Type and folder are kept as raw long values with read-only enum views.
 * The start time travels on the wire as an OLE Automation date double, and the string fields
 * default to empty strings rather than null. Clone makes a member-wise copy but gives the copy its
 * own OptionalParameters.
 */
using System;

using ENetCLRLib;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    public class ActivityEntry : ICloneable
    {
        /// <summary>
        /// Starts as an empty OptionalParameters, so GetAsnObject and Clone can use it on an entry
        /// built with the public constructor.
        /// </summary>
        private OptionalParameters optionalParams = new OptionalParameters();
        public string sId = "";
        public long lType;
        /// <summary>
        /// Read-only view; the type can be changed only through lType.
        /// </summary>
        public E_ACTIVITY_TYPE eActivityType {
            get { return (E_ACTIVITY_TYPE)lType; }
        }
        public bool bReadFlag;
        public DateTime dateStart;
        public long lFolder;
        public E_ACTIVITY_FOLDER eActivityFolder
        {
            get { return (E_ACTIVITY_FOLDER)lFolder; }
        }
        public string sContentText = "";
        public string sContentURL = "";
        public string sContentASCII = "";
        public string sEndpointText = "";
        public string sEndpointURL = "";

        public ActivityEntry() { }

        internal ActivityEntry(AsnActivitiesSetEntry asnActivitiesSetEntry)
        {
            // The message must not be null, since its members are read without a check.
            optionalParams = new OptionalParameters(asnActivitiesSetEntry.optionalParams);
            lType = asnActivitiesSetEntry.iType.mValue;
            bReadFlag = asnActivitiesSetEntry.bReadFlag.mValue;
            lFolder = asnActivitiesSetEntry.iFolder.mValue;
            // stStart is cast to Asn1Real and its double is passed to Common.FromOADate, matching
            // the ToOADate used when encoding.
            dateStart = Common.FromOADate(((Asn1Real)asnActivitiesSetEntry.stStart).mValue);
            sId = ENetCLRLib.Common.Asn1ToString(asnActivitiesSetEntry.u8sId);
            sContentText = ENetCLRLib.Common.Asn1ToString(asnActivitiesSetEntry.u8sContentText);
            sContentURL = ENetCLRLib.Common.Asn1ToString(asnActivitiesSetEntry.u8sContentURL);
            sContentASCII = ENetCLRLib.Common.Asn1ToString(asnActivitiesSetEntry.u8sContentASCII);
            sEndpointText = ENetCLRLib.Common.Asn1ToString(asnActivitiesSetEntry.u8sEndpointText);
            sEndpointURL = ENetCLRLib.Common.Asn1ToString(asnActivitiesSetEntry.u8sEndpointURL);
        }

        internal AsnActivitiesSetEntry GetAsnObject()
        {
            // stStart receives dateStart.ToOADate(); e.g. 31 Dec 1899 12:00 becomes 1.5, and
            // DateTime.MinValue becomes 0.
            AsnActivitiesSetEntry asnActivityObject = new AsnActivitiesSetEntry()
            {
                optionalParams = optionalParams.GetAsnObject(),
                iType = new Asn1Integer(lType),
                iFolder = new Asn1Integer(lFolder),
                bReadFlag = new Asn1Boolean(bReadFlag),
                stStart = new AsnSystemTime(dateStart.ToOADate()),
                u8sId = ENetCLRLib.Common.EnsureAsn1String(sId),
                u8sContentText = ENetCLRLib.Common.EnsureAsn1String(sContentText),
                u8sContentURL = ENetCLRLib.Common.EnsureAsn1String(sContentURL),
                u8sContentASCII = ENetCLRLib.Common.EnsureAsn1String(sContentASCII),
                u8sEndpointText = ENetCLRLib.Common.EnsureAsn1String(sEndpointText),
                u8sEndpointURL = ENetCLRLib.Common.EnsureAsn1String(sEndpointURL)
            };

            return asnActivityObject;
        }

        #region ICloneable Members

        public object Clone()
        {
            // MemberwiseClone copies every field; the strings are immutable and the rest are value
            // types, so only optionalParams needs its own copy.
            ActivityEntry cloneObject = (ActivityEntry)this.MemberwiseClone();
            cloneObject.optionalParams = (OptionalParameters)this.optionalParams.Clone();
            return cloneObject;
        }

        #endregion
    }
}
