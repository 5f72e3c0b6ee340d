/*
 * Holds one journal entry decoded from its ASN.1 form. Absent integers become 0 and an absent
 * start time becomes DateTime.MinValue. Clone returns a copy with the same field values.
 */
namespace UCServerConnector.Model
{
    using System;
    using ENetASNLibV4;

    /// <summary>
    /// One journal (call log) entry: a call or chat of a line user, its direction, duration,
    /// read flag, subject and memo.
    /// </summary>
    public class NetDatabaseJournal : ICloneable
    {
        public string sConnectionID;
        public string sLineUserName;
        public string sRemoteNumberSC;
        public E_JOURNAL_CALLTYPE eJournalCalltype;
        /// <summary>Direction, one of E_JOURNAL_ORIGIN.</summary>
        public long lOrigin;
        public long lReadFlag;
        /// <summary>Seconds connected; 0 for a call not answered.</summary>
        public long lDurationConnected;
        public DateTime dateStartTime;
        public string sSubject;
        public string sMemo;

        internal NetDatabaseJournal(AsnNetDatabaseJournal asnJournal)
        {
            sConnectionID = Common.Asn1ToString(asnJournal.u8sConnectionID);
            sLineUserName = Common.Asn1ToString(asnJournal.u8sLineUserName);
            sRemoteNumberSC = Common.Asn1ToString(asnJournal.u8sRemoteNumberSC);
            // A missing call type is cast from 0, so it becomes the enum's zero value.
            eJournalCalltype = (E_JOURNAL_CALLTYPE)(asnJournal.iCallType == null ? 0 : asnJournal.iCallType.mValue);
            // A missing origin reads as 0, which equals E_JOURNAL_ORIGIN.INBOUND, so it cannot be
            // told apart from an inbound entry.
            lOrigin = asnJournal.iOrigin == null ? 0 : asnJournal.iOrigin.mValue;
            lReadFlag = asnJournal.iReadFlag == null ? 0 : asnJournal.iReadFlag.mValue;
            lDurationConnected = asnJournal.iDurationConnected == null ? 0 : asnJournal.iDurationConnected.mValue;
            // A missing start time becomes DateTime.MinValue, so callers can test for MinValue to
            // detect it.
            dateStartTime = asnJournal.stStartTime == null ? DateTime.MinValue : Common.FromOADate(asnJournal.stStartTime.mValue);
            sSubject = Common.Asn1ToString(asnJournal.u8sSubject);
            sMemo = Common.Asn1ToString(asnJournal.u8sMemo);
        }

        /// <summary>
        /// MemberwiseClone copies every field. The fields are strings, numbers, an enum and a
        /// DateTime, so nothing mutable is shared.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
