/*
 * Gives each controller its client, that client's server connection and a cache of its own.
 * CleanUp empties the cache and Dispose frees it, both under the cache manager's collection
 * SyncRoot lock. CloneCacheDatas copies the entry stored for one user and eTag to another user by
 * reading a clone and then writing it with AddOrUpdateCache.
 */
using UCServerConnector.Caching;
using NLog;
using System;

namespace UCServerConnector.Controller
{
	/// <summary>
	/// Base-Class for all event controller.
	/// </summary>
	internal class ControllerBase : IDisposable
	{
		private static Logger m_Log = LogManager.GetCurrentClassLogger();
		/// <summary>Time-out for requests that wait for the server's answer however long it takes.</summary>
		protected const int _JOB_WAITTIME_INFINITE = int.MaxValue;
		protected volatile Object _syncroot;

		protected volatile Client m_Client;
		private string m_sClientLogString;
		protected volatile SrvConnection m_Connection;
		protected volatile CacheManager m_cacheManager;

		protected String _sMyContactId4Client
		{
			get
			{
				// With no client set, callers get an empty string, not null.
				if (m_Client != null)
				{
					return m_Client._sContactId;
				}
				else
				{
					return String.Empty;
				}
			}
		}

		protected string _sClientLogString
		{
			get { return m_sClientLogString; }
			private set { m_sClientLogString = value; }
		}

		internal ControllerBase(Client client)
		{
			_syncroot = new Object();
			this.m_Client = client;
			// A null client throws here, since its connection is read before any check.
			this.m_Connection = client._Connection;
			m_cacheManager = new CacheManager();

			// The log string is built once here, not on each access.
			m_sClientLogString = m_Client.ToLogString();
		}

		#region Cache-Operationen

		/// <summary>
		/// Räumt (leert) den Cache.
		/// </summary>
		protected internal virtual void CleanUp()
		{
			if (m_cacheManager != null)
			{
				lock (((System.Collections.ICollection)m_cacheManager).SyncRoot)
				{
					m_cacheManager.CleanupCache();
				}
			}
		}

		/// <summary>
		/// Kopiert alle gewünschten Datensätze aus einem Client-Datensatz in einen 
		/// anderen Client-Datensatz.
		/// </summary>
		virtual internal bool CloneCacheDatas(Guid toUserGuid, Guid fromUserGuid, Guid eTag)
		{
			bool bResult = false;
			// A null result covers both a missing entry and a read that threw, so in either case
			// nothing is written and false is returned.
			ICacheResult cacheResult = GetCacheDatas(fromUserGuid, eTag);
			if (cacheResult != null)
			{
				AddOrUpdateCache(toUserGuid, eTag, cacheResult);
				bResult = true;
			}

			return bResult;
		}

		private ICacheResult GetCacheDatas(Guid userGuid, Guid eTag)
		{
			try
			{
				{
					ICacheResult result = m_cacheManager.GetCacheResultDatas(userGuid, eTag);
					if (result != null)
					{
						// Hands back a clone of the cached result, not the stored instance.
						return (ICacheResult)result.Clone();
					}
				}
			}
			catch (Exception ex)
			{
				// The exception is only logged, and the caller just sees the null below.
				m_Log.ErrorException("Fehler bei GetCacheDatas", ex);
			}
			return null;
		}

		private void AddOrUpdateCache(Guid userGuid, Guid eTag, ICacheResult cacheResult)
		{
			// Writes take the same SyncRoot lock that CleanUp and Dispose use.
			lock (((System.Collections.ICollection)m_cacheManager).SyncRoot)
			{
				m_cacheManager.AddOrUpdateCache(userGuid, eTag, cacheResult, 0);
			}
		}

		#endregion

		#region Dispose-Implementierung

		/// <summary>
		/// Gibt die vom Cache belegteb Ressourcen frei.
		/// </summary>
		public virtual void Dispose()
		{
			if (m_cacheManager != null)
			{
				lock (((System.Collections.ICollection)m_cacheManager).SyncRoot)
				{
					m_cacheManager.Dispose();
				}
			}
		}

		#endregion
	}
}
