using NLog;
using System.Threading;
using System.Collections.Generic;
using System;
using Jallavik.Shared.UC.Threading;

namespace Jallavik.Shared.Common.Threading
{
    /// <summary>
     /// Handles the Thread locks for the UC objects
     /// </summary>
    class EUcThreadLockController
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Default constructor
        /// </summary>
        private EUcThreadLockController()
        {
            this.m_threadLockTable = new Dictionary<EUcThreadLock, object>();
        }

        

        /// <summary>
        /// Keyed by lock instance, with the locked object as the value. An entry exists from just
        /// before Monitor.Enter until Dispose.
        /// </summary>
        private volatile Dictionary<EUcThreadLock, object> m_threadLockTable;

        /// <summary>
        /// The instance of this object
        /// </summary>
        private static volatile EUcThreadLockController m_Instance = null;

        /// <summary>
        /// Sync a singleton access on this object
        /// </summary>
        private static readonly object syncroot = new Object();

        /// <summary>
        /// Provides access to the single instance. 
        /// </summary>
        public static EUcThreadLockController Instance
        {
            get
            {
                // This is double-checked locking; the volatile field ensures other threads see a
                // fully built instance.
                if (m_Instance == null)
                {
                    lock (syncroot)
                    {
                        if (m_Instance == null)
                        {
                            m_Instance = new EUcThreadLockController();
                        }
                    }
                }
                return m_Instance;
            }
        }

        /// <summary>
        /// Only changed under STATIC_SYNC_LOCK_OBJECT, so ids are unique and start at 1.
        /// </summary>
        private static int id = 0;

        /// <summary>
        /// Puts the lock into a thread to observe when a lock is obtained
        /// </summary>
        /// <param name="objThreadLock"></param>
        public int PutLock(EUcThreadLock objThreadLock, object objLock)
        {
            // This is the same lock RemoveLock takes, so additions and removals never overlap.
            lock (EUcThreadLock.STATIC_SYNC_LOCK_OBJECT)
            {
                m_threadLockTable[objThreadLock] = objLock;

                // When scanning is off the entry is still stored, but 0 is returned.
                if (EUcThreadLock.bThreadActivityScanningIsEnabled)
                {
                    id++;
                    return id;
                }
            }

            return 0;
        }

        /// <summary>
        /// Removes the lock on this thread
        /// </summary>
        /// <param name="objThreadLock"></param>
        public void RemoveLock(EUcThreadLock objThreadLock)
        {
            lock (EUcThreadLock.STATIC_SYNC_LOCK_OBJECT)
            {
                m_threadLockTable.Remove(objThreadLock);
               
            }
        }
    }
}
