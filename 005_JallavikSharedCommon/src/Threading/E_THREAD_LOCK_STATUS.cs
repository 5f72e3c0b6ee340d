namespace Jallavik.Shared.UC.Threading
{
    /// <summary>
    /// State of an EUcThreadLock: waiting for its monitor, or holding it.
    /// </summary>
    public enum E_THREAD_LOCK_STATUS
    {
        Waiting,
        Acquired
    }
}
