/*
 * Journal find options plus an ETag, empty by default, and an optional new-search flag.
 */
using System;

namespace UCServerConnector.Model
{
    public class NetDatabaseJournalFindExtendedOptions : NetDatabaseJournalFindOptions
    {
        public Guid eTag = Guid.Empty;
        public bool? newSearch = null;
    }
}
