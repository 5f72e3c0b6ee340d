/*
 * Holds one contact status search hit decoded from its ASN.1 form. Missing integers read as 0, and
 * Clone returns a field-by-field copy.
 */
namespace UCServerConnector.Model
{
    using System;
    using ENetASNLibV4;

    /// <summary>One contact found by a contact status search, with its presence.</summary>
    public class ContactStatusResultEntry : ICloneable
    {
        public long lClientSearchID;
        public long lClientRowID;
        public string sContactID;
        public long lPresenceState;

        internal ContactStatusResultEntry(AsnContactStatusResultEntry asnEntry)
        {
            lClientSearchID = asnEntry.iClientSearchID == null ? 0 : asnEntry.iClientSearchID.mValue;
            lClientRowID = asnEntry.iClientRowID == null ? 0 : asnEntry.iClientRowID.mValue;
            sContactID = Common.Asn1ToString(asnEntry.u8sContactID);
            lPresenceState = asnEntry.iPresenceState == null ? 0 : asnEntry.iPresenceState.mValue;
        }

        /// <summary>
        /// MemberwiseClone is a full copy here because every field is a long or an immutable
        /// string, so the copy shares nothing that can be changed.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
