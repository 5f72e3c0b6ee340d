/*
 * This class pairs a base lock that times out after the common default with clean-up in
 * ClientManager. When the lock timer fires, or the object is disposed, it asks the manager to
 * destroy the client lock object stored under this identifier.
 */
using System;

using Jallavik.Shared.Common;
using NLog;

namespace UCServerConnector.Eventing
{
    class ClientLockObject : LockObjectAutoDispose, IDisposable
    {
        public ClientLockObject(String strLockIdentifier): 
            base(Common.iDefaultLockTimeoutSec, strLockIdentifier)
        { }

        public override IDisposable GetLock()
        {
            LockTimerElapsed += new EventHandler(ClientLockObject_LockTimerElapsed);
            return base.GetLock(Common.iDefaultLockTimeoutSec);
        }

        void ClientLockObject_LockTimerElapsed(object sender, EventArgs e)
        {
            String strLockIdentifier = this.GetLockIdentifierString();
            ClientManager.Instance.DestroyClientLockObject(strLockIdentifier);
        }

        #region IDisposable implementation block

        /// <summary>
        /// The identifier is read before base.Dispose runs. Because the class lists IDisposable
        /// again, calls made through IDisposable reach this hiding method, while calls made through
        /// a base-class reference do not.
        /// </summary>
        public new void Dispose()
        {
            string strLockIdentifier = this.GetLockIdentifierString();

            base.Dispose();

            ClientManager.Instance.DestroyClientLockObject(strLockIdentifier);
        }
        #endregion //implementation of IDisposable
    }
}
