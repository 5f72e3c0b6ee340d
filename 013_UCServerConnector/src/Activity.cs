/*
 * Relays a user's activity controller content-push events to its own subscribers and passes
 * entry-list and content-push requests through to that controller, recording any error on the
 * user. GetEvents attaches the relay and CleanUp detaches it.
 */
using System;
using System.Collections.Generic;
using NLog;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;


namespace UCServerConnector
{
    public class Activity
    {
        #region private members

        private readonly User m_User;

        #endregion

        #region private static members

        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        #endregion

        #region public events

        public event ActivitySourceContentPushEvent SourceContentPush;

        #endregion

        #region internal methods

        internal Activity(User user)
        {
            m_User = user;
        }

        #endregion

        #region public methods

      
        /// <summary>
        /// Each missing link in the user, client and controller chain is logged as a warning and
        /// subscription is skipped, so no pushes are relayed until GetEvents is called again with
        /// the chain in place.
        /// </summary>
        public void GetEvents()
        {
            try
            {
                if (m_User == null)
                {
                    m_Log.Warn("GetEvents - User is null!");
                    return;
                }

                if (m_User._Client == null)
                {
                    m_Log.Warn("GetEvents - Client is null!");
                    return;
                }

                if (m_User._Client._ActivityController == null)
                {
                    m_Log.Warn("GetEvents - ActivityController is null!");
                    return;
                }

                m_User._Client._ActivityController.SourceContentPush += _ActivityController_SourceContentPush;
            }
            catch (Exception exception)
            {
                string exMsg = string.Format("ControllerException: {0} {1}", exception.Message, m_User.ToLogString());
                m_Log.ErrorException(exMsg, exception);
            }
        }

        /// <summary>
        /// Unlike GetEvents, this does not check the chain; any exception, including one from a
        /// missing link, is logged and not rethrown.
        /// </summary>
        internal void CleanUp()
        {
            try
            {
                m_User._Client._ActivityController.SourceContentPush -= _ActivityController_SourceContentPush;
            }
            catch (Exception exception)
            {
                m_Log.ErrorException("Activities CleanUp " + m_User.ToLogString(), exception);
            }
        }

        /// <summary>
        /// Forwards the controller's original sender, not this wrapper.
        /// </summary>
        private void _ActivityController_SourceContentPush(object o, GetActivityContentPushArgs e)
        {
            ActivitySourceContentPushEvent tmp = SourceContentPush;
            if (tmp != null)
            {
                tmp(o, e);
            }
        }

        /// <summary>
        /// The controller takes the list before the data source, so its argument order differs from
        /// this method's.
        /// </summary>
        public bool SetEntryList(int iOperation, string sOwner, string datasource, List<ActivityEntry> activitiesList)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._ActivityController.SetEntryList(iOperation, sOwner, activitiesList, datasource, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        /// <summary>
        /// As with SetEntryList, the error is stored in LastError only when the controller reports
        /// failure.
        /// </summary>
        public bool SetContentPush(string strTo, byte[] rgData, string strMIME)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._ActivityController.SetContentPush(strTo, rgData, strMIME, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        #endregion
    }
}
