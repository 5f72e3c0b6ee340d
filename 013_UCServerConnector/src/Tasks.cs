/*
 * Passes a user's task requests to the task controller and sends task-change notifications on to
 * subscribers, dropping any whose event type is in a filter. GetEvents must run first: it creates
 * the filter and then subscribes to the controller, and FilterEvents is null until then. Every
 * query and update method reaches the controller through the user's client with no null checks,
 * and stores any error it gets back in the user's LastError. Methods for one item wrap their
 * single ID or task in a list and make the same controller call as the methods for many items.
 */
using System;
using System.Collections.Generic;

using UCServerConnector.Model;
using UCServerConnector.Eventing;

namespace UCServerConnector
{
    public class Tasks
    {
        /// <summary>
        /// Raised from the controller's change handler for each change whose type is not in the
        /// filter.
        /// </summary>
        public event TaskControllerEvent TaskChangedEvent;

        internal Tasks(User user)
        {
            m_User = user;
        }

        #region public methods

        /// <summary>
        /// Creates the filter before the null checks, so FilterEvents is non-null after this call
        /// even if the method then returns early.
        /// </summary>
        public void GetEvents()
        {
            try
            {
                m_filterEvents = new FilterEvents<TaskEventType>();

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

                if (m_User._Client._TaskController == null)
                {
                    m_Log.Warn("GetEvents - TaskController is null!");
                    return;
                }

                // Subscription happens only after all three checks pass, and the filter already
                // exists by then, so the handler never reads a null filter.
                m_User._Client._TaskController.TaskEntryChanged += new TaskControllerEvent(_TaskController_TaskEntryChanged);
            }
            catch (Exception ex)
            {
                // The exception is logged with its message and stack trace and not rethrown, so
                // the caller gets no sign that subscribing failed.
                string sMessage = string.Format("ControllerException: {0} at {1}", ex.Message, ex.StackTrace);
                m_Log.ErrorException(sMessage, ex);
            }
        }

        private void _TaskController_TaskEntryChanged(object o, UCServerConnector.EventingArgs.TaskChangeArgs e)
        {
            // Copying the delegate to a local means a subscriber that leaves between the check and
            // the call cannot cause a null invocation.
            TaskControllerEvent taskChanged = TaskChangedEvent;
            // Changes whose type the filter contains are dropped; all others go on with the
            // original sender and arguments.
            if (taskChanged != null && !m_filterEvents.Contains(e.EventType))
                taskChanged(o, e);
        }

        /// <summary>
        /// Null until GetEvents has run.
        /// </summary>
        public FilterEvents<TaskEventType> FilterEvents
        {
            get { return m_filterEvents; }
        }

        public List<NetDatabaseTask> GetEntries(NetDatabaseTaskFindExtendedOptions netDatabaseTaskFindOptions)
        {
            ErrorInfo sError;
            // Passes this user's Id along with the options, unlike GetEntriesCount, which passes
            // the options alone.
            List<NetDatabaseTask> result = m_User._Client._TaskController.GetTaskEntries(m_User.Id, netDatabaseTaskFindOptions, out sError);

            // LastError is written only when an error comes back, so an earlier error stays in
            // place after a later call succeeds.
            if (sError != null)
                m_User.LastError = sError;

            return result;
        }

        public Int64? GetEntriesCount(NetDatabaseTaskFindOptions netDatabaseTaskFindOptions)
        {
            ErrorInfo sError;
            Int64? result = m_User._Client._TaskController.GetTaskEntriesCount(netDatabaseTaskFindOptions, out sError);

            if (sError != null)
                m_User.LastError = sError;

            return result;
        }

        public Int64? GetUpcomingTaskCount(bool bForceRefresh)
        {
            ErrorInfo sError;

            Int64? result = m_User._Client._TaskController.GetUpcomingTaskCount(bForceRefresh, out sError);

            if (sError != null)
                m_User.LastError = sError;

            return result;
        }

        public string Add(NetDatabaseTask netDatabaseTask)
        {
            ErrorInfo sError;
            string result = m_User._Client._TaskController.AddTaskEntry(netDatabaseTask, out sError);

            if (sError != null)
                m_User.LastError = sError;

            return result;
        }

        public bool Remove(string sTaskID)
        {
            ErrorInfo sError;
            // Sends the single ID through the same list-based controller call that RemoveEntries
            // uses.
            bool result = m_User._Client._TaskController.RemoveTaskEntries(Common.StringToList(sTaskID), out sError);

            // The boolean methods copy the error only on false; on false LastError is overwritten
            // even if the error is null, and on true it keeps its earlier value.
            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool RemoveEntries(List<string> taskIDs)
        {
            ErrorInfo sError;
            bool result = m_User._Client._TaskController.RemoveTaskEntries(taskIDs, out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool Modify(NetDatabaseTask netDatabaseTask)
        {
            ErrorInfo sError;
            // Wraps the one task in a list so it uses the same controller call as ModifyEntries.
            bool result = m_User._Client._TaskController.ModifyTaskEntries(NetDatabaseTaskToList(netDatabaseTask), out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool ModifyEntries(List<NetDatabaseTask> netDatabaseTasks)
        {
            ErrorInfo sError;
            bool result = m_User._Client._TaskController.ModifyTaskEntries(netDatabaseTasks, out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool SetState(E_TASK_STATE eTaskState, string sTaskID)
        {
            ErrorInfo sError;
            bool result = m_User._Client._TaskController.SetTaskEntriesState(eTaskState, Common.StringToList(sTaskID), out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool SetStartTime(string taskID, DateTime startTime)
        {
            ErrorInfo sError;
            // The controller takes the single ID directly here, so no list is built.
            bool result = m_User._Client._TaskController.SetStartTime(taskID, startTime, out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool SetEntriesState(E_TASK_STATE eTaskState, List<string> sTaskID)
        {
            ErrorInfo sError;
            bool result = m_User._Client._TaskController.SetTaskEntriesState(eTaskState, sTaskID, out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool SetReminder(String TaskId, bool bReminderActive, DateTime dateReminderTime)
        {
            ErrorInfo sError;
            bool result = m_User._Client._TaskController.SetTaskEntriesReminder(Common.StringToList(TaskId), bReminderActive, dateReminderTime, out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        public bool SetEntriesReminder(List<string> TaskIds, bool bReminderActive, DateTime dateReminderTime)
        {
            ErrorInfo sError;
            bool result = m_User._Client._TaskController.SetTaskEntriesReminder(TaskIds, bReminderActive, dateReminderTime, out sError);

            if (!result)
                m_User.LastError = sError;

            return result;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Sets capacity 1 for the single task that Modify passes in.
        /// </summary>
        private List<NetDatabaseTask> NetDatabaseTaskToList(NetDatabaseTask netDatabaseTask)
        {
            List<NetDatabaseTask> netDatabaseTasks = new List<NetDatabaseTask>(1);
            netDatabaseTasks.Add(netDatabaseTask);
            return netDatabaseTasks;
        }

        #endregion

        #region private vars

        /// <summary>
        /// Static, so one logger is shared by every instance.
        /// </summary>
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        private FilterEvents<TaskEventType> m_filterEvents = null;

        /// <summary>
        /// Set only in the internal constructor; every controller call goes through this user's
        /// client.
        /// </summary>
        private User m_User = null;

        #endregion
    }
}
