namespace UCServerConnector.Caching
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// The cached search results of one controller: per user GUID a CacheUserItem holding the
    /// results under their ETag. Callers lock its ICollection.SyncRoot around every call.
    /// </summary>
    internal class CacheManager : Dictionary<Guid, CacheUserItem>, IDisposable
    {
        /// <summary>
        /// Stores a result under user and ETag, replacing an older one. A lifetime of zero or less
        /// means the default event session timeout.
        /// </summary>
        internal void AddOrUpdateCache(Guid userGuid, Guid eTag, ICacheResult cacheResult, int iLifetimeSec = 0)
        {
            CacheUserItem userItem;
            if (!TryGetValue(userGuid, out userItem))
            {
                userItem = new CacheUserItem();
                this[userGuid] = userItem;
            }
            userItem.Set(eTag, cacheResult, iLifetimeSec);
        }

        /// <summary>The result under user and ETag; null when there is none or it has expired.</summary>
        internal ICacheResult GetCacheResultDatas(Guid userGuid, Guid eTag)
        {
            CacheUserItem userItem;
            return TryGetValue(userGuid, out userItem) ? userItem.Get(eTag) : null;
        }

        internal void RemoveCacheDatas(Guid userGuid, Guid eTag)
        {
            CacheUserItem userItem;
            if (TryGetValue(userGuid, out userItem))
            {
                userItem.Remove(eTag);
            }
        }

        /// <summary>Lets every result of the user live iSeconds from now on.</summary>
        internal void UpdateCacheLifetime(Guid userGuid, int iSeconds)
        {
            CacheUserItem userItem;
            if (TryGetValue(userGuid, out userItem))
            {
                userItem.GetCacheItems().ForEach(item => item.dtExpires = DateTime.UtcNow.AddSeconds(iSeconds));
            }
        }

        internal Dictionary<Guid, CacheUserItem> GetAllCacheResults()
        {
            return this;
        }

        internal void CleanupCache()
        {
            Clear();
        }

        public void Dispose()
        {
            Clear();
        }
    }

    /// <summary>The cached results of one user, by ETag.</summary>
    internal class CacheUserItem
    {
        private readonly Dictionary<Guid, CacheManagerResultItem> m_items = new Dictionary<Guid, CacheManagerResultItem>();

        internal void Set(Guid eTag, ICacheResult cacheResult, int iLifetimeSec)
        {
            if (iLifetimeSec <= 0) iLifetimeSec = Common.iDefaultClientEventSessionTimeoutSec;
            m_items[eTag] = new CacheManagerResultItem { result = cacheResult, dtExpires = DateTime.UtcNow.AddSeconds(iLifetimeSec) };
        }

        internal ICacheResult Get(Guid eTag)
        {
            CacheManagerResultItem item;
            if (!m_items.TryGetValue(eTag, out item)) return null;
            if (item.dtExpires >= DateTime.UtcNow) return item.result;
            m_items.Remove(eTag);
            return null;
        }

        internal void Remove(Guid eTag)
        {
            m_items.Remove(eTag);
        }

        /// <summary>The results not yet expired; expired ones are dropped.</summary>
        internal List<CacheManagerResultItem> GetCacheItems()
        {
            foreach (Guid eTag in m_items.Where(kv => kv.Value.dtExpires < DateTime.UtcNow).Select(kv => kv.Key).ToList())
            {
                m_items.Remove(eTag);
            }
            return m_items.Values.ToList();
        }
    }

    /// <summary>One cached result and the time it expires (UTC).</summary>
    internal class CacheManagerResultItem
    {
        internal ICacheResult result;
        internal DateTime dtExpires;
    }
}
