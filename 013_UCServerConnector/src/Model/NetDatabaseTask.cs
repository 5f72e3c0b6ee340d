/*
 * Holds a user's task, decoded from the server's ASN.1 form or built by the caller and encoded
 * with GetAsnObject. Absent values decode to 0, false or DateTime.MinValue, and encoding always
 * writes every field.
 */
namespace UCServerConnector.Model
{
    using System;
    using Com.Garlabex.Asn1.Runtime;
    using ENetASNLibV4;

    /// <summary>One task of a user: subject, owner, state, start and due date, reminder.</summary>
    public class NetDatabaseTask : ICloneable
    {
        public string sTaskID;
        public string sOwner;
        public string sSubject;
        public E_TASK_STATE eState;
        public DateTime dateStartDate;
        public DateTime dateDueDate;
        public bool bReminderActive;
        public DateTime dateReminderTime;

        public NetDatabaseTask()
        {
        }

        internal NetDatabaseTask(AsnNetDatabaseTask asnTask)
        {
            sTaskID = Common.Asn1ToString(asnTask.u8sTaskID);
            sOwner = Common.Asn1ToString(asnTask.u8sOwner);
            sSubject = Common.Asn1ToString(asnTask.u8sSubject);
            // A missing state is cast from 0, so it becomes the enum's zero value.
            eState = (E_TASK_STATE)(asnTask.iState == null ? 0 : asnTask.iState.mValue);
            // Missing dates become DateTime.MinValue. Re-encoding that value sends OLE date 0.0,
            // not an absent field.
            dateStartDate = asnTask.stStartDate == null ? DateTime.MinValue : Common.FromOADate(asnTask.stStartDate.mValue);
            dateDueDate = asnTask.stDueDate == null ? DateTime.MinValue : Common.FromOADate(asnTask.stDueDate.mValue);
            // A missing reminder flag reads as false, so dateReminderTime is only meaningful when
            // this flag is true.
            bReminderActive = asnTask.bReminderActive != null && asnTask.bReminderActive.mValue;
            dateReminderTime = asnTask.stReminderTime == null ? DateTime.MinValue : Common.FromOADate(asnTask.stReminderTime.mValue);
        }

        internal AsnNetDatabaseTask GetAsnObject()
        {
            // Every field is always written. A task created with the parameterless constructor
            // sends its unset dates as OLE date 0.0.
            return new AsnNetDatabaseTask
            {
                u8sTaskID = Common.EnsureAsn1String(sTaskID),
                u8sOwner = Common.EnsureAsn1String(sOwner),
                u8sSubject = Common.EnsureAsn1String(sSubject),
                iState = new Asn1Integer((long)eState),
                stStartDate = new AsnSystemTime(dateStartDate.ToOADate()),
                stDueDate = new AsnSystemTime(dateDueDate.ToOADate()),
                bReminderActive = new Asn1Boolean(bReminderActive),
                stReminderTime = new AsnSystemTime(dateReminderTime.ToOADate())
            };
        }

        /// <summary>
        /// A copy with the same field values is enough because every field is a string, enum, bool
        /// or DateTime.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
