/*
 * Five ICacheResult types each wrap the outcome of one kind of search (contacts, favourites,
 * journal entries, appointments, contact status) so a CacheManager can keep it per user and ETag.
 * Each IsValid accepts whatever find options it is given, and each Clone builds a new wrapper in
 * which a null list or result stays null. ContactCacheResult copies only its list, while the
 * others clone every element.
 */
namespace UCServerConnector.Caching
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using UCServerConnector.Model;

    /// <summary>Cached contact search; valid for any find options.</summary>
    internal class ContactCacheResult : ICacheResult
    {
        private readonly NetDatabaseFindExtendedOptions m_findOptions;
        internal List<INetDatabaseContact> Contacts { get; private set; }

        /// <summary>
        /// findOptions may be left out; it is stored as given, null included, and Clone hands the
        /// same object on.
        /// </summary>
        internal ContactCacheResult(List<INetDatabaseContact> result, NetDatabaseFindExtendedOptions findOptions = null)
        {
            Contacts = result;
            m_findOptions = findOptions;
        }

        /// <summary>
        /// Returns true for every argument, null included, so the options alone never make this
        /// entry count as stale.
        /// </summary>
        public bool IsValid(IFindOptions findOptions) { return true; }

        public object Clone()
        {
            // A new list holding the same contact objects: adding or removing entries in the copy
            // leaves the cached list alone, but editing a contact changes it in the cache as well.
            return new ContactCacheResult(Contacts == null ? null : new List<INetDatabaseContact>(Contacts), m_findOptions);
        }
    }

    /// <summary>Cached favourites search; valid for any find options.</summary>
    internal class FavoritCacheResult : ICacheResult
    {
        private readonly ClientContactsFindExtendedOptions m_findOptions;
        internal List<ClientContentContact> Contacts { get; private set; }

        internal FavoritCacheResult(List<ClientContentContact> result, ClientContactsFindExtendedOptions findOptions)
        {
            Contacts = result;
            m_findOptions = findOptions;
        }

        public bool IsValid(IFindOptions findOptions) { return true; }

        public object Clone()
        {
            // Unlike ContactCacheResult, each contact is cloned here; the find options object is
            // shared by the original and the copy.
            return new FavoritCacheResult(Contacts == null ? null : Contacts.Select(c => (ClientContentContact)c.Clone()).ToList(), m_findOptions);
        }
    }

    /// <summary>Cached journal search; valid for any find options.</summary>
    internal class JournalCacheResult : ICacheResult
    {
        internal List<NetDatabaseJournal> JournalEntries { get; private set; }

        internal JournalCacheResult(List<NetDatabaseJournal> result)
        {
            JournalEntries = result;
        }

        public bool IsValid(IFindOptions findOptions) { return true; }

        public object Clone()
        {
            // Each journal entry is replaced by its own Clone in a new list.
            return new JournalCacheResult(JournalEntries == null ? null : JournalEntries.Select(j => (NetDatabaseJournal)j.Clone()).ToList());
        }
    }

    /// <summary>Cached appointment search; valid for any find options.</summary>
    internal class AppointmentCacheResult : ICacheResult
    {
        internal List<AppointmentEntry> Appointments { get; private set; }

        internal AppointmentCacheResult(List<AppointmentEntry> result)
        {
            Appointments = result;
        }

        public bool IsValid(IFindOptions findOptions) { return true; }

        public object Clone()
        {
            return new AppointmentCacheResult(Appointments == null ? null : Appointments.Select(a => (AppointmentEntry)a.Clone()).ToList());
        }
    }

    /// <summary>Cached contact status search; valid for any find options.</summary>
    internal class ContactStatusRequestCacheResult : ICacheResult
    {
        internal ContactStatusRequestResult ContactStatusRequestResult { get; private set; }

        internal ContactStatusRequestCacheResult(ContactStatusRequestResult result)
        {
            ContactStatusRequestResult = result;
        }

        public bool IsValid(IFindOptions findOptions) { return true; }

        public object Clone()
        {
            // The single status result is copied through its own Clone; a null result gives a
            // wrapper that also holds null.
            return new ContactStatusRequestCacheResult(ContactStatusRequestResult == null ? null : (ContactStatusRequestResult)ContactStatusRequestResult.Clone());
        }
    }
}
