using System;
using System.Collections.Generic;
using UCServerConnector.Model;
using NLog;


namespace UCServerConnector
{
    /// <summary>
    /// Thin wrapper over the client's settings controller that records the returned ErrorInfo in
    /// the user's LastError.
    /// </summary>
    public class ServerSettings
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();
        private User m_User;


        internal ServerSettings(User user)
        {
            m_User = user;
        }


        public void GetEvents()
        { }


        internal void CleanUp()
        {
        }

        #region licensing

        /// <summary>
        /// Returns the controller's success flag; on false the error is stored in LastError and the
        /// out value comes from the controller unchanged.
        /// </summary>
        public bool GetLicensedFeatureCount(out LicensedFeatureCount licenseFeatureCount)
        {
            ErrorInfo ei = null;
            var iError = m_User._Client._ServerSettingsController.GetLicensedFeatureCount(out licenseFeatureCount, out ei);
            // LastError is set only on failure, so an earlier error stays in place after a
            // success.
            if (iError == false)
            {
                m_User.LastError = ei;
            }

            return iError;
        }

        #endregion

        #region Dynamic Rights

        /// <summary>
        /// Gibt die globalen dynamischen Rechte des CurrentUsers vom Server
        /// </summary>
        /// <param name="userDynamicRights">Liste mit dynamic Rights</param>
        /// <returns>true/false</returns>
        public bool GetSettingsGlobalDynamicRights(out UserDynamicRights userDynamicRights)
        {
            ErrorInfo ei = null;
            var iError = m_User._Client._ServerSettingsController.GetSettingsGlobalDynamicRights(out userDynamicRights, out ei);
            if (iError == false)
            {
                m_User.LastError = ei;
            }

            return iError;
        }

        /// <summary>
        /// Gibt die von anderen Usern oder Owner uns gewährten dynamische Rechte des CurrentUsers vom Server
        /// </summary>
        /// <param name="userDynamicRights">Liste mit dynamic Rights</param>
        /// <returns>true/false</returns>
        public bool GetSettingsDynamicGroupRights(out List<UserDynamicRights> userDynamicRights)
        {
            ErrorInfo ei = null;
            var iError = m_User._Client._ServerSettingsController.GetSettingsDynamicGroupRights(out userDynamicRights, out ei);
            if (iError == false)
            {
                m_User.LastError = ei;
            }

            return iError;
        }

        /// <summary>
        /// Gibt die individuell vergebenen (custom individuell) dynamischen Rechte des CurrentUsers vom Server
        /// </summary>
        /// <param name="userDynamicRights">Liste mit dynamic Rights</param>
        /// <returns>true/false</returns>
        public bool GetSettingsDynamicRights(out List<UserDynamicRights> userDynamicRights)
        {
            ErrorInfo ei = null;
            var iError = m_User._Client._ServerSettingsController.GetSettingsDynamicRights(out userDynamicRights, out ei);
            if (iError == false)
            {
                m_User.LastError = ei;
            }

            return iError;
        }

        #endregion

        #region meta directory settings

        /// <summary>
        /// Gibt die letzte Meta-Konfiguration zurück, die Permanent auf Disk gespeichert wurde
        /// </summary>
        /// <param name="bEncryptPassword">Verschlüsselt das LDAP-Kennwort das mit zurückgegeben wird</param>
        /// <returns>Objekt mit Einstellungen</returns>
        public MetaDirectorySettings GetMetaSettings(bool bEncryptPassword = false)
        {
            ErrorInfo ei = null;
            var md = m_User._Client._ServerSettingsController.GetMetaSettings(bEncryptPassword, out ei);
            // Here success is judged by a non-null ErrorInfo, not by a flag, so a null return with
            // no error leaves LastError as it was.
            if (ei != null)
            {
                m_User.LastError = ei;
            }
            return md;
        }

        /// <summary>
        /// Gibt die letzte Meta-Konfiguration zurück, die Permanent auf Disk gespeichert wurde
        /// </summary>
        /// <param name="bEncryptPassword">Verschlüsselt das LDAP-Kennwort das mit zurückgegeben wird</param>
        /// <returns>Objekt mit Einstellungen</returns>
        public MetaDirectorySettings GetMetaPhonebookSettings(bool bEncryptPassword = false)
        {
            // Same error handling as GetMetaSettings.
            ErrorInfo ei = null;
            var md = m_User._Client._ServerSettingsController.GetMetaPhonebookSettings(bEncryptPassword, out ei);
            if (ei != null)
            {
                m_User.LastError = ei;
            }
            return md;
        }

        #endregion

        #region Push Notification

        /// <summary>
        /// Registriert den aktuellen UCClient bei einem Push-Service
        /// </summary>
        /// <param name="registerPushArgument">Arguments zur Registrierung</param>
        /// <returns>true/false</returns>
        public Boolean AppsRegisterPush(AppsRegisterPushArgument registerPushArgument)
        {
            ErrorInfo ei = null;
            bool bSuccess = m_User._Client._ServerSettingsController.AppsRegisterPush(registerPushArgument, out ei);
            if (!bSuccess)
            {
                m_User.LastError = ei;
            }
            return bSuccess;
        }

        #endregion
    }
}
