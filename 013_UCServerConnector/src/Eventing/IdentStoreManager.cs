using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using NLog;

namespace UCServerConnector.Eventing
{
	/// <summary>
	/// One store entry: the user an ident belongs to and the time the ident was last resolved, in
	/// local time.
	/// </summary>
	internal class IdentStoreItem
	{
		private Guid m_UserID;
		public Guid UserID
		{
			get { return m_UserID; }
		}

		private Guid m_Ident;
		public Guid Ident
		{
			get { return m_Ident; }
		}

		private DateTime m_lastUsed;
		public DateTime datLastUsed
		{
			get { return m_lastUsed; }
		}

		internal void SetLastUsedTimestamp()
		{
			m_lastUsed = DateTime.Now;
		}

		internal IdentStoreItem(Guid userID, Guid identETag)
		{
			m_UserID = userID;
			m_Ident = identETag;

			m_lastUsed = DateTime.Now;
		}
	}

	/// <summary>
	/// Provides methodes to store and access user IDs over ident 
	/// (X-Callback-Only-For-Header value).
	/// </summary>
	public sealed class IdentStoreManager
	{
		private static Logger m_Log = LogManager.GetCurrentClassLogger();

		// Singleton-Implementierung
		private static volatile IdentStoreManager m_Instance = null;
		private static readonly object syncroot = new object();

		private volatile Dictionary<Guid, IdentStoreItem> m_IdentStoreElements;

		internal Dictionary<Guid, IdentStoreItem> IdentStoreCollection
		{
			get
			{
				// The lock is released as soon as the reference is returned, so callers that read
				// or enumerate the returned dictionary are not protected by it.
				lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
				{
					return m_IdentStoreElements;
				}
			}
		}

		public static IdentStoreManager Instance
		{
			get
			{
				// Double-checked locking: the volatile field lets the unlocked first check see a
				// fully constructed instance, and the second check inside the lock keeps two
				// threads from each creating one.
				if (m_Instance == null)
				{
					lock (syncroot)
					{
						if (m_Instance == null)
						{
							m_Instance = new IdentStoreManager();
						}
					}
				}

				return m_Instance;
			}
		}

		private IdentStoreManager()
		{
			m_IdentStoreElements = new Dictionary<Guid, IdentStoreItem>();
		}

		/// <summary>
		/// Creates a new ident and appends it to the client datas.
		/// </summary>
		/// <param name="userID">Der Benutzer/Client für den der Ident erzeugt werden soll.</param>
		/// <returns>returns generated ident element data.</returns>
		public Guid CreateIdent(Guid userID)
		{
			// The lock is taken here as well as in the two-argument overload; the lock is
			// re-entrant on the same thread, so the nested acquisition does not deadlock.
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				Guid identGuid = Guid.NewGuid();
				return CreateIdent(userID, identGuid);
			}
		}

		/// <summary>
		/// Adds a new Ident, which is created by the REST-Backend, to the storage.
		/// </summary>
		/// <param name="userID">Die ID des Benutzers/Client für den der Ident angelegt werden soll.</param>
		/// <param name="eTagIdentGuid">Die von RESTBackend erzeugte ID (im eTag-Format).</param>
		/// <returns>returns generated ident element</returns>
		public Guid CreateIdent(Guid userID, Guid eTagIdentGuid)
		{
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				IdentStoreItem item = new IdentStoreItem(userID, eTagIdentGuid);
				// An ident that is already stored is replaced by a fresh item for the given user,
				// so re-registering an ident moves it to the new user and resets its last-used
				// time; adding it a second time never throws.
				if (m_IdentStoreElements.ContainsKey(eTagIdentGuid))
				{
					m_Log.Debug("UpdateIdent [UserID={0}] - [Ident={1}]", userID, eTagIdentGuid);
					m_IdentStoreElements[eTagIdentGuid] = item;
				}
				else
				{
					m_Log.Debug("CreateIdent [UserID={0}] - [Ident={1}]", userID, eTagIdentGuid);
					m_IdentStoreElements.Add(eTagIdentGuid, item);
				}
				return eTagIdentGuid;
			}
		}

		/// <summary>
		/// Löscht alle Ident zu einem Benutzer aus dem Cache.
		/// </summary>
		/// <param name="userID">Die anzugebende User ID.</param>
		/// <returns>Die Liste der zu dieser UserID gehörenden und aus dem IdentStore gelöschten Idents.</returns>
		public List<Guid> RemoveIdentForUser(Guid userID)
		{
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				m_Log.Debug("RemoveIdentForUser [UserID={0}]", userID);
				List<Guid> removedIdents = new List<Guid>();
				List<Guid> foundIdents = new List<Guid>();
				foreach (IdentStoreItem item in m_IdentStoreElements.Values)
				{
					if (item.UserID == userID)
					{
						foundIdents.Add(item.Ident);
					}
				}

				// Matching idents are collected first and removed afterwards, because removing
				// entries from the dictionary while enumerating its Values would make the
				// enumeration throw.
				foreach (Guid identETag in foundIdents)
				{
					if (m_IdentStoreElements.ContainsKey(identETag))
					{
						m_IdentStoreElements.Remove(identETag);
						removedIdents.Add(identETag);
					}
				}

				m_Log.Debug("RemoveIdentForUser returning {0} ident elements. [UserID={1}]",
						removedIdents.Count, userID);

				return removedIdents;
			}
		}

		/// <summary>
		/// Entfernt einen bestimmten Ident aus dem Speicher.
		/// </summary>
		/// <param name="identGuid">Die zu entfernende Ident-Guid.</param>
		/// <returns>true, wenn erfolgreich, sonst false</returns>
		public bool RemoveIdent(Guid identGuid)
		{
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				m_Log.Debug("RemoveIdent [Ident={0}]", identGuid);

				bool bRemoved = false;
				if (m_IdentStoreElements.ContainsKey(identGuid))
				{
					bRemoved = m_IdentStoreElements.Remove(identGuid);
				}

				m_Log.Debug("RemoveIdent removed({0}): {1}", identGuid, bRemoved);

				return bRemoved;
			}
		}

		/// <summary>
		/// Alle Idents entfernen.
		/// </summary>
		internal void CleanUp()
		{
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				m_Log.Debug("IdentStore/CleanUp");
				m_IdentStoreElements.Clear();
			}
		}

		/// <summary>
		/// Prüft ob ein ident gültig, bzw. vorhanden ist.
		/// </summary>
		/// <param name="identGuid">Die zu prüfende ident.</param>
		/// <returns>True, wenn vorhanden, andernfalls false.</returns>
		public bool IsValidIdent(Guid identGuid)
		{
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				bool bFound = m_IdentStoreElements.ContainsKey(identGuid);
				m_Log.Debug("IdentStoreElements contains({0}): {1}", identGuid, bFound);
				return bFound;
			}
		}

		/// <summary>
		/// Delivers the corresponding user With the ID of an Ident, to check against other users.
		/// </summary>
		/// <param name="identGuid">The Ident to search for.</param>
		/// <returns>User ID associated with the ident.</returns>
		public Guid GetUserIdForIdent(Guid identGuid)
		{
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				// Returns Guid.Empty when the ident is unknown; callers have to treat that value
				// as "no user".
				Guid userGuid = Guid.Empty;

				m_Log.Debug("GetUserIdForIdent [Ident={0}]", identGuid);

				if (m_IdentStoreElements.ContainsKey(identGuid))
				{
					IdentStoreItem item = m_IdentStoreElements[identGuid];
					if (item != null)
					{
						// Only a successful lookup through this method refreshes the last-used
						// time; IsValidIdent and GetIdentForUser leave it unchanged.
						item.SetLastUsedTimestamp();
						userGuid = item.UserID;
					}
				}

				m_Log.Debug("GetUserIdForIdent [Ident={0}] [UserId={1}]", identGuid, userGuid);

				return userGuid;
			}
		}

		/// <summary>
		/// Holt den ersten für einen userGuid registrierten Ident.
		/// </summary>
		/// <param name="userID">Die gewünschte UserID als Guid.</param>
		/// <returns>Eine Liste mit dem Ident, der zu dieser UserID registriert ist. Andernfalls
		/// wird eine leere Collection zurück geliefert.</returns>
		internal List<Guid> GetIdentForUser(Guid userID)
		{
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				m_Log.Debug("GetIdentForUser [UserID={0}]", userID);
				List<Guid> foundDesiredIdents = new List<Guid>();

				// Stops at the first match, so the list holds at most one ident even when the user
				// owns several; which one comes first depends on dictionary enumeration order.
				foreach (IdentStoreItem item in m_IdentStoreElements.Values)
				{
					if (item.UserID.Equals(userID))
					{
						foundDesiredIdents.Add(item.Ident);
						break;
					}
				}

				m_Log.Debug("GetIdentForUser returning {0} ident elements. [UserID={1}]",
						 foundDesiredIdents.Count, userID);

				return foundDesiredIdents;
			}
		}

		/// <summary>
		/// This function logs off the clients of all elements in the IdentStore!
		/// </summary>
		public void LogoffAllUserClients()
		{
			// The store lock is held while all clients are logged off, so other threads that use
			// the store wait until the forced logoff has finished.
			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				m_Log.Info("IdentStore/LogoffAllUserClients started");

				ClientManager.Instance.LogoffClientsForced();

				m_Log.Info("IdentStore/LogoffAllUserClients completed");
			}
		}

		internal DataSet GetAnalyseData()
		{
			DataSet dsIdentStoreDataSet = new DataSet("IdentStoreDataSet");
			DataTable dtIdentStoreItems = dsIdentStoreDataSet.Tables.Add("IdentStoreItems");
			dtIdentStoreItems.Columns.Add("Key", typeof(string));
			dtIdentStoreItems.Columns.Add("UserID", typeof(string));
			dtIdentStoreItems.Columns.Add("ITemKey", typeof(string));
			dtIdentStoreItems.Columns.Add("lastUsed", typeof(DateTime));

			lock (((System.Collections.ICollection)m_IdentStoreElements).SyncRoot)
			{
				// Rows are filled while the lock is held, so the snapshot cannot change halfway
				// through; the DataSet itself is built outside the lock because it touches no
				// shared state.
				foreach (Guid key in m_IdentStoreElements.Keys)
				{
					IdentStoreItem item = IdentStoreCollection[key];
					dtIdentStoreItems.Rows.Add(key.ToString(), item.UserID, item.Ident.ToString(), item.datLastUsed);
				}
			}

			return dsIdentStoreDataSet;
		}
	}
}
