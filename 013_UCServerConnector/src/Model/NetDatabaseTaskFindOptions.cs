using System;
using System.Collections.Generic;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;
using System.Collections;

namespace UCServerConnector.Model
{
    /// <summary>
    /// This structure describes the task find options.
    /// </summary>
    public class NetDatabaseTaskFindOptions
    {
        /// <summary>
        /// Flags E_TASK_FILTER_FLAGS are used to specify which psrameters have been set
        /// </summary>
        public E_TASK_FILTER_FLAGS bsFlags;

        /// <summary>
        /// The maximum number of <see cref="Task"/> entries to be returned. Setting this value to a low value improves the performance of the call.
        /// </summary>
        public long lMaxNumEntries = 0;

        /// <summary>
        /// OptionalParameters
        /// </summary>
        private OptionalParameters optionalParams;

         /// <summary>
        /// Start of the filter process, the <see cref="Task"/> starts within the time interval if its <see cref="Task"/> <c>StartDate</c>is within the timeframe of <see cref="dateStartDateFrom"/> and <see cref="dateStartDateTo"/>. This filter is ignored if it contains a wrong time format or <see cref="dateStartDateFrom"/> is greater than <see cref="dateStartDateTo"/>.
        /// </summary>
        public DateTime dateStartDateFrom;

        /// <summary>
        /// End of the filter process, the <see cref="Task"/> starts within the time interval if its <see cref="Task"/> <c>StartDate</c>is within the timeframe of <see cref="dateStartDateFrom"/> and <see cref="dateStartDateTo"/>. This filter is ignored if it contains a wrong time format or <see cref="dateStartDateFrom"/> is greater than <see cref="dateStartDateTo"/>.
        /// </summary>
        public DateTime dateStartDateTo;

        /// <summary>
        /// List of <see cref="Contact"/> entries whose owner <see cref="Task"/> that should not be returned. Setting this value to a low number of CtiOwner vs TotalOwner improves the performance of the call.
        /// </summary>
        public List<string> sListOwnerNames = new List<string>();

        #region Public methods

        /// <summary>
        /// Create a new instance of <see cref="NetDatabaseTaskFindOptions"/>.
        /// </summary>
        public NetDatabaseTaskFindOptions() { }

        #endregion

        #region Internal methods

        internal AsnNetDatabaseTaskFindOptions GetAsnObject()
        {
            // The flag enum's integer value becomes a BitArray, starting from the low bit.
            int[] arrayInts = new int[] { (int)this.bsFlags };
            AsnNetDatabaseTaskFindFlags bsAsnFlag = new AsnNetDatabaseTaskFindFlags(new BitArray(arrayInts));

            AsnNetDatabaseTaskFindOptions taskFindOptions = null;
            // A null owner list sends no owner names. An empty list sends an empty sequence.
            if (this.sListOwnerNames == null)
            {
                taskFindOptions = new AsnNetDatabaseTaskFindOptions(bsAsnFlag, this.lMaxNumEntries, this.dateStartDateFrom.ToOADate(), this.dateStartDateTo.ToOADate(), null);
            }
            else
            {
                // The element array is sized to Count before it is filled by index. Changing the
                // list during the loop would break that.
                taskFindOptions = new AsnNetDatabaseTaskFindOptions(bsAsnFlag, this.lMaxNumEntries, this.dateStartDateFrom.ToOADate(), this.dateStartDateTo.ToOADate(), new UTF8StringList(this.sListOwnerNames.Count));
                
                int loopCounter = 0;
                Asn1UTF8String asn1String;
                foreach(string sOwnerName in this.sListOwnerNames)
                {
                    asn1String = Common.EnsureAsn1String(sOwnerName);
                    taskFindOptions.u8slistOwnerNames.elements[loopCounter] = asn1String;
                    loopCounter++;
                }
            }
            
            // optionalParams is never assigned in this class, so it is normally null and not sent.
            if (optionalParams != null)
            {
                    taskFindOptions.optionalParams = optionalParams.GetAsnObject();
            }
            return taskFindOptions;
        }

        #endregion
    }
}
