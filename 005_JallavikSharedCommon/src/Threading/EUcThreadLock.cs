using System;
using System.Diagnostics;
using System.Threading;
using System.Xml.Serialization;
using System.Xml.Serialization.Advanced;
using System.Net.NetworkInformation;



using System.IO;
using NLog;
using Jallavik.Shared.Common;
using Jallavik.Shared.UC.Threading;

namespace Jallavik.Shared.Common.Threading
{
    /// <summary>
    /// Acquires a monitor when constructed and releases it on Dispose, so it is meant for a using
    /// block. Dispose must run on the thread that acquired the lock, because Monitor.Exit requires
    /// the owner.
    /// </summary>
    public class EUcThreadLock : IDisposable
    {

        /// <summary>
        /// The controller also takes this lock to guard its lock table.
        /// </summary>
        [XmlIgnore]
        internal static object STATIC_SYNC_LOCK_OBJECT = new object();

        [XmlIgnore]
        internal E_THREAD_LOCK_STATUS status;

        /// <summary>
        /// Instantiate the lock object
        /// </summary>
        /// <param name="objLock">The UC object to lock</param>
        /// <returns>The UC thread lock object instance</returns>
        public static EUcThreadLock Lock(object objLock)
        {
            // Blocks until the monitor on objLock is acquired.
            return new EUcThreadLock(objLock);
        }

        /// <summary>
        /// Gets or sets a value indicating whether [thread activity scanning is enabled]. If this is set to true then this instance will be persisted to the filesystem for analyzing deadlocks.
        /// </summary>
        /// <value>
        /// <c>true</c> if [thread activity scanning is enabled]; otherwise, <c>false</c>.
        /// </value>
        public static bool bThreadActivityScanningIsEnabled { get; set; } = false;

        /// <summary>
        /// Gets or sets the directory/path where the scan files of thread locks should be stored. A valid value must be set in order to create files. The directory must exist.
        /// </summary>
        /// <value>
        /// The current thread activity scanning filepath.
        /// </value>
        public static string sThreadActivityScanningFilepath { get; set; } = null;

        // constructor only for xml-deserialization
        internal EUcThreadLock()
        {}

        #region public fields
        /// <summary>
        /// These are Environment.TickCount milliseconds, which wrap around about every 24.9 days.
        /// nAcquired - nStart is the wait time in milliseconds, e.g. 1500 - 1000 = 500 ms.
        /// </summary>
        public int nStart { get; set; }
        public int nAcquired { get; set; }
        public int nEnd { get; set; }

        public DateTime dtStart { get; set; }
        public DateTime dtAcquired { get; set; }
        public DateTime dtEnd { get; set; }

        [XmlIgnore]
        public object objLock { get; internal set; }

        public int objHash { get; set; }

        /// <summary>
        /// Gets the lock id.
        /// </summary>
        /// <value>
        /// The lock id.
        /// </value>
        public int lockId { get; set; }

        /// <summary>
        /// Gets the identifier of the managed thread.
        /// </summary>
        /// <returns>An integer that represents a unique identifier for this managed thread.</returns>
        public int threadId { get; set; }

        public bool isBackgroundThread { get; set; }

        /// <summary>
        /// Gets or sets a snapshot of the stack of the locking thread, taken when the lock is persisted. Only set when bThreadActivityScanningIsEnabled is true.
        /// </summary>
        public string ThreadStack { get; set; }

        public bool bIsActive { get; set; }

        /// <summary>
        /// Gets the managed thread of the current thread for doing stack trace analysis
        /// </summary>
        [XmlIgnore]
        internal Thread currentThread { get; private set; }

        #endregion // public fields


        /// <summary>
        /// Initializes a new instance of the <see cref="EUcThreadLock"/> class.
        /// </summary>
        /// <param name="obj2Lock">The object2 lock.</param>
        private EUcThreadLock(object obj2Lock) : this()
        {
            this.objLock = obj2Lock;
            // A null obj2Lock throws here, before anything is registered. The hash is kept because
            // objLock itself is not serialized.
            this.objHash = obj2Lock.GetHashCode();
            this.nStart = Environment.TickCount;
            this.dtStart = DateTime.UtcNow;
            this.currentThread = Thread.CurrentThread;
            this.threadId = Thread.CurrentThread.ManagedThreadId;
            this.isBackgroundThread = Thread.CurrentThread.IsBackground;
            
            this.status = E_THREAD_LOCK_STATUS.Waiting;
            // Registering before Monitor.Enter makes a waiting thread visible in the table. lockId
            // stays 0 unless scanning was enabled at this point.
            this.lockId = EUcThreadLockController.Instance.PutLock(this, objLock);
            

            Monitor.Enter(objLock);

            bIsActive = true;
            
            this.nAcquired = Environment.TickCount;
            this.dtAcquired = DateTime.UtcNow;

            this.status = E_THREAD_LOCK_STATUS.Acquired;
        }

        /// <summary>
        /// Cleanup.
        /// </summary>
        public void Dispose()
        {
            // If the calling thread does not own the monitor, Exit throws
            // SynchronizationLockException and RemoveLock is skipped, so the table entry remains.
            bIsActive = false;
            Monitor.Exit(this.objLock);

            EUcThreadLockController.Instance.RemoveLock(this);

            this.nEnd = System.Environment.TickCount;
            this.dtEnd = DateTime.UtcNow;

            if (bThreadActivityScanningIsEnabled)
            {
                // The file is written later on a pool thread, after Dispose has already returned.
                ThreadPool.QueueUserWorkItem(SerializeMe);
            }
            
        }

        private void SerializeMe(object obj)
        {
            // No file is written if the path is unset or the directory does not exist.
            if (String.IsNullOrEmpty(sThreadActivityScanningFilepath))
                return;

            if (!Directory.Exists(sThreadActivityScanningFilepath))
                return;

            FileStream fs = null;

            try
            {
                // The stack is taken when the file is written, not when the lock was taken, so it
                // shows wherever the locking thread is by then.
                ThreadStack = this.GetCurrentStackTrace();
                // FileMode.Create overwrites any file with the same lockId, so every lock taken
                // while scanning was off writes to Thread0.log.
                string path = string.Format("{0}\\Thread{1}.log", sThreadActivityScanningFilepath, lockId);
                fs = new FileStream(path, FileMode.Create);
                XmlSerializer serializer = new XmlSerializer(this.GetType());
                serializer.Serialize(fs, this);
              
            }
            catch (Exception ) {}
            finally
            {
                if (fs != null)
                {
                    fs.Close();
                    fs.Dispose();
                }
            }
        }

        /// <summary>
        /// Does a stack trace while the thread is suspended; Used for thread lock debugging
        /// </summary>
        /// <returns>The current threads stack trace prior to suspending the thread</returns>
        private string GetCurrentStackTrace()
        {
            string currentStackText = null;
            
            if (currentThread == null)
                return null;
            
            System.Diagnostics.StackTrace currentTrace = this.GetStackTrace(currentThread);

            if (currentTrace != null)
            {
                currentStackText = currentTrace.ToString();
            }

            return currentStackText;
        }

        /// <summary>
        /// Gets the stack trace; based on a very easy (and working) solution in http://stackoverflow.com/questions/13474427/access-stack-trace-from-external-c-sharp-thread
        /// </summary>
        /// <param name="targetThread">The target thread to get the stack trace for; important stack trace may be not accessible for method calls that resume the thread!</param>
        /// <returns>a new stack trace object</returns>
        private System.Diagnostics.StackTrace GetStackTrace(Thread targetThread)
        {
            System.Diagnostics.StackTrace stackTrace = null;
            ManualResetEventSlim ready = new ManualResetEventSlim();

            // If the target stays suspended, the helper thread resumes it after 200 ms.
            new Thread(() =>
            {
                // Backstop to release thread in case of deadlock:
                ready.Set();
                Thread.Sleep(200);
                try { targetThread.Resume(); }
                catch { }
            }).Start();

            // Waiting here ensures the helper is running before the target is suspended, so the
            // backstop cannot miss.
            ready.Wait();
            targetThread.Suspend();
            try
            {
                try
                {
                    // targetThread is stopped, but we cannot trust Thread.ThreadState.
                    // Instead, we're hoping that GetStackTrace will fail with an exception
                    // if the Thread isn't actually Suspended.
                    stackTrace = new System.Diagnostics.StackTrace(targetThread, true);
                }
                catch { }
            }
            finally
            {
                // If Resume fails, the captured stack is discarded and null is returned.
                try { targetThread.Resume(); }
                         catch { stackTrace = null; }
            }

            return stackTrace;
        }

    }
}
