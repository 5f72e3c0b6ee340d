/*
 * Wraps one user's client content XML controller. It forwards the controller's update events to
 * its own listeners and passes reads and writes of the XML document through, copying any error
 * into the user's LastError. It also keeps one transaction flag guarded by a lock. GetEvents
 * subscribes to the controller and CleanUp unsubscribes. StartTransaction must come before
 * CommitTransaction or RevertTransaction, which push changes to the server or reload the model
 * from it and then clear the flag whether or not that call succeeded.
 */
using System;
using System.Xml.Linq;
using Com.Garlabex.Asn1.Runtime;


using NLog;

using UCServerConnector.EventingArgs;
using UCServerConnector.Controller;
using Jallavik.Shared.Common;

namespace UCServerConnector
{
    /// <summary>
    /// Access to the client XML content of a user.
    /// </summary>
    class ClientContentXML
    {
        #region private members
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Gives access to the client's controllers and receives every error this class reports
        /// through LastError.
        /// </summary>
        private User m_User;

        /// <summary>
        /// Indicates whether a transaction is running or not.
        /// </summary>
        private bool m_bInTransaction;

        /// <summary>
        /// Object to synchronize Transaction
        /// </summary>
        private volatile object m_oSyncTransactionObject;
        #endregion

        #region Events

        /// <summary>
        /// Raised with this instance as sender for each controller update, but only after GetEvents
        /// has subscribed.
        /// </summary>
        internal event UpdateClientContentEvent UpdateClientContent;

        /// <summary>
        /// Registers for client content updates of the controller
        /// </summary>
        public void GetEvents()
        {
            // Each call adds the handler again, so calling this twice makes every update reach
            // listeners twice.
            m_User._Client._ClientContentXMLController.UpdateClientContent += UpdateClientContentControllerEvent;
        }

        internal void CleanUp()
        {
            // Counterpart to GetEvents; without it the controller keeps a reference to this object
            // and keeps forwarding updates.
            m_User._Client._ClientContentXMLController.UpdateClientContent -= UpdateClientContentControllerEvent;
        }

        /// <summary>
        /// handler for controller event
        /// - forwards the update to the event-listener
        /// </summary>
        /// <param name="o"></param>
        /// <param name="e"></param>
        private void UpdateClientContentControllerEvent(object o, MyUpdateClientContentArgument e)
        {
            OnUpdateClientContentEvent(e);
        }

        private void OnUpdateClientContentEvent(MyUpdateClientContentArgument e)
        {
            // An exception thrown by a listener is logged here and not rethrown into the
            // controller that raised the update.
            try
            {
                if (UpdateClientContent != null)
                {
                    UpdateClientContent(this, e);
                }
            }
            catch (Exception exception)
            {
                m_Log.Error("Exception within OnUpdateClientContentEvent: {0} at {1}", exception.Message, exception.StackTrace);
            }
        }

        #endregion

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="user"></param>
        internal ClientContentXML(User user)
        {
            // Every transaction member locks on this object, so it must exist before any of them
            // runs.
            m_oSyncTransactionObject = new object();

            m_User = user;
        }


        public bool StartTransaction()
        {
            lock (m_oSyncTransactionObject)
            {
                // IsInTransaction locks the same object again; Monitor locks are reentrant, so the
                // nested lock on the same thread does not block.
                if (IsInTransaction)
                {
                    // Only one transaction can be open at a time; a second start fails and leaves
                    // the first one open.
                    m_User.LastError = new ErrorInfo(-1, -6, "Controller already in Transaction!", E_ERRORSOURCE.ES_CLIENT);
                    m_Log.Error("{0} {1}", m_User.LastError.GetError4Log(), m_User.ToLogString());
                    return false;
                }

                m_bInTransaction = true;

                if (m_Log.IsDebugEnabled) m_Log.Debug("Start ClientContentController Transaction");

                // The flag was just set under the lock, so this returns true.
                return IsInTransaction;
            }
        }

        public bool IsInTransaction
        {
            get
            {
                // Reading under the lock gives a value consistent with a start, commit or revert
                // running on another thread.
                lock (m_oSyncTransactionObject)
                {
                    if (m_bInTransaction)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
        }

        public bool CommitTransaction()
        {
            lock (m_oSyncTransactionObject)
            {
                bool bOk = false;

                // Commit without a prior successful StartTransaction fails with the -1/-6 client
                // error and sends nothing to the server.
                if (!IsInTransaction)
                {
                    m_User.LastError = new ErrorInfo(-1, -6, "Controller has no active transaction!", E_ERRORSOURCE.ES_CLIENT);
                    m_Log.Error("{0} {1}", m_User.LastError.GetError4Log(), m_User.ToLogString());
                    return bOk;
                }

                
                if (m_Log.IsDebugEnabled) m_Log.Debug("close transaction - commit changes");

                ErrorInfo aInfo;

                // Sends the pending local changes to the server; on failure the controller's error
                // becomes the user's LastError.
                bOk = m_User._Client._ClientContentXMLController.CommitChangesToUCServer(out aInfo);
                if (!bOk)
                {
                    m_User.LastError = aInfo;
                    if (m_Log.IsDebugEnabled) m_Log.Debug("Error committing changes to UCServer {0} {1}", m_User.LastError.GetError4Log(), m_User.ToLogString());
                }

                // Cleared even when the commit failed, so after a failed commit a new
                // StartTransaction is needed before trying again.
                m_bInTransaction = false;
                
                return bOk;
            }
        }

        public bool RevertTransaction()
        {
            lock (m_oSyncTransactionObject)
            {
                bool bOk = false;

                if (!IsInTransaction)
                {
                    m_User.LastError = new ErrorInfo(-1, -6, "Controller has no active transaction!", E_ERRORSOURCE.ES_CLIENT);
                    m_Log.Error("{0} {1}", m_User.LastError.GetError4Log(), m_User.ToLogString());
                    return bOk;
                }

                
                if (m_Log.IsDebugEnabled) m_Log.Debug("close transaction - revert changes");

                ErrorInfo aInfo;

                // Reverting reloads the data model from the server, replacing the local changes
                // instead of sending them.
                bOk = m_User._Client._ClientContentXMLController.UpdateDataModelFromUCServer(out aInfo);
                if (!bOk)
                {
                    m_User.LastError = aInfo;
                    if (m_Log.IsDebugEnabled) m_Log.Debug("Error reverting changes {0} {1}", m_User.LastError.GetError4Log(), m_User.ToLogString());
                }

                // As with commit, the transaction ends here whether or not the reload succeeded.
                m_bInTransaction = false;
                
                return bOk;
            }
        }

        /// <summary>
        /// Returns the XML Content from the data model
        /// </summary>
        /// <param name="xDocument"></param>
        /// <returns></returns>
        public bool GetClientXmlContent(out XDocument xDocument)
        {
            ErrorInfo outErrorInfo = null;

            // Works without a transaction; LastError is only set when the controller reports
            // failure.
            bool bOk = m_User._Client._ClientContentXMLController.ASNGetClientXMLContent(out xDocument, out outErrorInfo);

            if (!bOk)
            {
                m_User.LastError = outErrorInfo;
            }

            return bOk;
        }

        /// <summary>
        /// Sets the content into the data model
        /// </summary>
        /// <param name="xDocument"></param>
        /// <param name="sNewRevision"></param>
        /// <returns></returns>
        public bool SetClientXmlContent(XDocument xDocument, out string sNewRevision)
        {
            ErrorInfo outErrorInfo = null;

            // The controller supplies the revision id produced by this write through sNewRevision.
            bool bOk = m_User._Client._ClientContentXMLController.ASNSetClientXmlContent(xDocument, out sNewRevision, out outErrorInfo);

            if (!bOk)
            {
                m_User.LastError = outErrorInfo;
            }

            return bOk;
        }

        public string GetCurrentRevisionId()
        {
            // Reads the controller's revision id directly, with no error handling and no change to
            // LastError.
            return m_User._Client._ClientContentXMLController._CurrentXmlRevisionId;
        }
    }
}
