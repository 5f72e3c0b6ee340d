using System;
using System.Threading;

namespace Jallavik.Shared.Common
{
    /// <summary>
    /// A lock object that hands out its lock as an IDisposable; disposing the object releases
    /// the lock it holds.
    /// </summary>
    public interface IDisposableLockObject : IDisposable
    {
        IDisposable GetLock();
    }

    /// <summary>
    /// Monitor lock handed out as an IDisposable: GetLock waits for the lock, disposing the
    /// returned object releases it (once). Like a lock block, it is re-entrant on one thread.
    /// </summary>
    public class LockObject
    {
        private readonly object m_sync = new object();

        public IDisposable GetLock()
        {
            Monitor.Enter(m_sync);
            return new Releaser(m_sync);
        }

        private sealed class Releaser : IDisposable
        {
            private object m_sync;

            public Releaser(object sync)
            {
                m_sync = sync;
            }

            public void Dispose()
            {
                object sync = Interlocked.Exchange(ref m_sync, null);
                if (sync != null)
                    Monitor.Exit(sync);
            }
        }
    }
}
