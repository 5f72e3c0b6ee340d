using System;
using System.Threading;

namespace Jallavik.Shared.Common
{
    //>RefDoc
    /// <summary>
    /// Lock style that determines the maximum life time based upon a internal timer
    /// NOTE: USE SPARINGLY: Only used for opening files - for instance 
    /// AVOID timers, use effective multithreading-lock patterns WHENEVER possible.
    /// </summary>
    //<RefDoc
    public class LockObjectAutoDispose : IDisposableLockObject
    {
        #region [  Non-public members  ]
        /// <summary>
        /// Created lazily on the first GetLock and reused for every later lock; Dispose stops and
        /// disposes it.
        /// </summary>
        private System.Threading.Timer m_timer;
        private string m_strLockIdentifier;
        private bool m_bTimerElapsed;
        private LockObject m_LockObject;
        /// <summary>
        /// Holds only the most recent lock handed out; Dispose releases this one and no earlier
        /// ones.
        /// </summary>
        private System.IDisposable m_LockDisposer;
        #endregion   //non public members


        #region [  events  ]
        /// <summary>
        /// Lock Timeout event - occurs if a running lock exceeds the maximum
        /// life time
        /// </summary>
        public event EventHandler LockTimerElapsed;
        #endregion   //events

        #region [  constructor and destructor  ]
        /// <summary>
        /// Instancing the object
        /// </summary>
        /// <param name="defaultLockTimeoutSec">the maximum life time</param>
        /// <param name="strLockIdentifier">Optional lock identifier</param>
        public LockObjectAutoDispose(int defaultLockTimeoutSec = 0, string strLockIdentifier = "")
        {
            // Zero or a negative timeout falls back to 300 seconds, so the timer always gets a
            // positive period.
            if (defaultLockTimeoutSec > 0)
            {
                m_nLockTimeoutSec = defaultLockTimeoutSec;
            }
            else
            {
                m_nLockTimeoutSec = 300;
            }

            // A blank identifier is replaced by a new GUID string, so GetLockIdentifierString
            // never returns an empty value.
            if (!string.IsNullOrWhiteSpace(strLockIdentifier))
            {
                m_strLockIdentifier = strLockIdentifier;
            }
            else
            {
                m_strLockIdentifier = System.Guid.NewGuid().ToString();
            }
            m_LockObject = new LockObject();
        }
        #endregion  //constructor
        #region [  General methods  ]
        /// <summary>
        /// Returns a lock for general access with default lock timeout
        /// </summary>
        /// <remarks>If Lock is not disposed of within the life time, 
        /// the TimerElapsed Event is fired
        /// </remarks>
        /// <returns>The current lock</returns>
        public virtual System.IDisposable GetLock()
        {
            return GetLock(m_nLockTimeoutSec);
        }

        /// <summary>
        /// Returns a lock for general access using the passed in timeout parameter
        /// </summary>
        /// <param name="lockTimeoutSec">the maximum life time in seconds</param>
        /// <remarks>If Lock is not disposed of within the passed life time, 
        /// the TimerElapsed Event is fired
        /// </remarks>
        /// <returns>The current lock</returns>
        public virtual System.IDisposable GetLock(int lockTimeoutSec)
        {
            // Zero or a negative value uses the timeout chosen in the constructor, so a caller can
            // pass 0 to mean "default".
            if (lockTimeoutSec <= 0)
                lockTimeoutSec = m_nLockTimeoutSec;

            if (m_timer == null)
            {
                m_timer = new Timer(new TimerCallback(OnTimerElapsed), this, Timeout.Infinite, Timeout.Infinite);
            }
            // The lock is taken before the timer starts, so time spent waiting for the lock does
            // not count toward the timeout.
            m_LockDisposer = m_LockObject.GetLock();
            // One-shot timer: due time in milliseconds (for example 300 s gives 300000 ms) with no
            // period. A later GetLock restarts the countdown.
            m_timer.Change(lockTimeoutSec * 1000, Timeout.Infinite);
            return new TimedLock(this, m_LockDisposer);
        }

        /// <summary>
        /// Disposes of the lock object
        /// </summary>
        public void Dispose()
        {
            if (m_timer != null)
            {
                m_timer.Change(Timeout.Infinite, Timeout.Infinite);
                m_timer.Dispose();
            }
            if (m_LockDisposer != null)
                m_LockDisposer.Dispose();
        }
        #endregion   //General methods

        #region [  internal methods  ]

        /// <summary>
        /// Runs on a thread-pool thread. The timer is stopped and the flag set before the event is
        /// raised, so handlers already see IsTimerElapsed true.
        /// </summary>
        private void OnTimerElapsed(Object sender)
        {
            m_timer.Change(Timeout.Infinite, Timeout.Infinite);
            m_bTimerElapsed = true;
            FireLockTimerElapsed();
        }

        /// <summary>
        /// Lock handed to the caller: stops the timer before releasing the underlying lock.
        /// </summary>
        private sealed class TimedLock : System.IDisposable
        {
            private readonly LockObjectAutoDispose m_owner;
            private readonly System.IDisposable m_inner;
            private bool m_bDisposed;

            public TimedLock(LockObjectAutoDispose owner, System.IDisposable inner)
            {
                m_owner = owner;
                m_inner = inner;
            }

            public void Dispose()
            {
                if (m_bDisposed)
                    return;
                m_bDisposed = true;
                try
                {
                    m_owner.m_timer.Change(Timeout.Infinite, Timeout.Infinite);
                }
                catch (ObjectDisposedException)
                {
                }
                m_inner.Dispose();
            }
        }

        private void FireLockTimerElapsed()
        {
            // Copies the handler to a local so that an unsubscribe on another thread between the
            // check and the call cannot cause a null call.
            EventHandler handler = this.LockTimerElapsed;
            if (handler != null)
                handler(this, new EventArgs());
        }
        #endregion   //internal methods

        #region [  non public members  ]
        /// <summary>
        /// Initialised to the same 300-second default the constructor applies to a non-positive
        /// argument.
        /// </summary>
        private int m_nLockTimeoutSec = 300;
        #endregion   //non public members
        #region data-access methods
        /// <summary>
        /// Returns true if the lock has timed out
        /// </summary>
        public bool IsTimerElapsed()
        {
            return m_bTimerElapsed;
        }
        public string GetLockIdentifierString()
        {
            return m_strLockIdentifier;
        }
        #endregion //data-access methods
    }
}
