/*
 * Holds appointment search criteria: a date range and, in the extended form, an ETag and a
 * nullable new-search flag.
 */
using System;

namespace UCServerConnector.Model
{
    public class AppointmentEntryFindOptions
    {
        public DateTime dateFrom = DateTime.MinValue;
        public DateTime dateTo = DateTime.MinValue;
    }

    public class AppointmentEntryFindExtendedOptions : AppointmentEntryFindOptions
    {
        public Guid eTag = Guid.Empty;
        public Nullable<bool> newSearch;
    }
}
