using System.Collections.Generic;

using NLog;

using UCServerConnector.Model;

namespace UCServerConnector
{
    /// <summary>
    /// Appointments
    /// </summary>
    public class Appointments
    {
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();
        private readonly User m_User;

        internal Appointments(User user)
        {
            m_User = user;
        }

        public bool SetEntry(AppointmentEntry appointment)
        {
            ErrorInfo outErrorInfo;

            // Every wrapper in this class follows the same rule: on failure the controller's error
            // goes to the user's LastError, and on success LastError is left unchanged.
            bool bOk = m_User._Client._AppointmentController.SetEntry(appointment, out outErrorInfo);

            if (!bOk)
            {
                m_User.LastError = outErrorInfo;
            }

            return bOk;
        }

        /// <summary>
        /// Removes the corresponding appointment entry
        /// </summary>
        /// <param name="sEntryID"></param>
        /// <returns></returns>
        public bool RemoveEntry(string sEntryID)
        {
            ErrorInfo outErrorInfo;

            bool bOk = m_User._Client._AppointmentController.RemoveEntry(sEntryID, out outErrorInfo);

            if (!bOk)
            {
                m_User.LastError = outErrorInfo;
            }

            return bOk;
        }

        /// <summary>
        /// Gets all appointment entries available 
        /// </summary>
        /// <param name="sOwner"></param>
        /// <param name="findOptions"></param>
        /// <returns></returns>
        public List<AppointmentEntry> GetAllEntriesForUser(string sOwner, AppointmentEntryFindExtendedOptions findOptions)
        {
            ErrorInfo outErrorInfo;

            // Unlike GetActualEntriesForUser, this call also passes the user's own id. An error is
            // detected by a non-null ErrorInfo, not by the list, so a list and an error can both
            // be returned.
            List<AppointmentEntry> list = m_User._Client._AppointmentController.GetAllEntriesForUser(m_User.Id, sOwner, findOptions, out outErrorInfo);

            if (outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            return list;
        }

        /// <summary>
        /// Gets all actual appointment entries available
        /// </summary>
        /// <param name="sOwner"></param>
        /// <param name="findOptions"></param>
        /// <returns></returns>
        public List<AppointmentEntry> GetActualEntriesForUser(string sOwner, AppointmentEntryFindExtendedOptions findOptions)
        {
            ErrorInfo outErrorInfo;

            // Here too the result list is returned as is, even when an error was recorded.
            List<AppointmentEntry> list = m_User._Client._AppointmentController.GetActualEntriesForUser(sOwner, findOptions, out outErrorInfo);

            if (outErrorInfo != null)
            {
                m_User.LastError = outErrorInfo;
            }

            return list;
        }

        /// <summary>
        /// Sets a whole list of appointment entries if available
        /// </summary>
        /// <param name="sOwner"></param>
        /// <param name="appointmentList"></param>
        /// <param name="sDatasource"></param>
        /// <returns></returns>
        public bool SetSeriesEntriesList(string sOwner, string sDatasource, List<AppointmentEntry> appointmentList)
        {
            ErrorInfo outErrorInfo;

            bool bOk = m_User._Client._AppointmentController.SetSeriesEntriesList(sOwner, sDatasource, appointmentList, out outErrorInfo);

            if (!bOk)
            {
                m_User.LastError = outErrorInfo;
            }

            return bOk;
        }

        /// <summary>
        /// Sets a whole list of appointment entries to overwrite the whole list if available
        /// </summary>
        /// <param name="sOwner"></param>
        /// <param name="appointmentList"></param>
        /// <param name="datasource"></param>
        /// <returns></returns>
        public bool SetEntryList(string sOwner, string datasource, List<AppointmentEntry> appointmentList)
        {
            ErrorInfo outErrorInfo;

            // The argument order differs from the public signature: the controller takes the list
            // before the datasource.
            bool bOk = m_User._Client._AppointmentController.SetEntryList(sOwner, appointmentList, datasource, out outErrorInfo);

            if (!bOk)
            {
                m_User.LastError = outErrorInfo;
            }

            return bOk;
        }
    }
}
