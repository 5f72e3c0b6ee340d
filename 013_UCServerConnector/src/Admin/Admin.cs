using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Shared.Common;
using System.Timers;
using UCServerConnector.Eventing;
using NLog;
using UCServerConnector.Controller;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Admin
{
    /// <summary>
    /// Admin class TC
    /// </summary>
    public class Admin
    {
        private static NLog.Logger m_Log = LogManager.GetCurrentClassLogger();
        private readonly User m_User;
        public ErrorInfo LastError;

        /// <summary>
        /// Resolves on every access through the user's current client, so it throws if no login has
        /// stored a client yet.
        /// </summary>
        internal AdminController _AdminController => m_User._Client._AdminController;

        internal Admin(User user)
        {
            this.m_User = user;
        }

        /// <summary>
        /// Erstellt Verbindung zu ucServer
        /// </summary>
        /// <param name="sAdminUser">mivolix Admin User name</param>
        /// <param name="sAdminPwd">mivolix Admin User Passwort</param>
        /// <param name="sUCServer">Name oder IP des mivolix Servers</param>
        /// <param name="iPort">Port des mivolix Servers</param>    
        /// <returns>true wenn erfolgreich</returns>

        public bool Login(string sAdminUser, string sAdminPwd, string sUCServer, int iPort,
            E_TLSSecurityOption tlsSecurityOption)
        {
            // Convenience overload: no server-to-server mode and no auto-logoff, with only the TLS
            // option chosen by the caller.
            return Login(sAdminUser, sAdminPwd, sUCServer, iPort, false, false, tlsSecurityOption);
        }

        /// <summary>
        /// Connects Client(Admin) to ucServer
        /// </summary>
        /// <param name="sAdminUser">mivolix Admin User name</param>
        /// <param name="sAdminPwd">mivolix Admin User Passwort</param>
        /// <param name="sUCServer">Name oder IP des mivolix Servers</param>
        /// <param name="iPort">Port des mivolix Servers</param>    
        /// <returns>true if succeded</returns>
        public bool Login(string sAdminUser, string sAdminPwd, string sUCServer, int iPort, bool bServer2Server = false, bool bAutoLogoff = false,
            E_TLSSecurityOption tlsSecurityOption = E_TLSSecurityOption.TLS_Secured)
        {

            // The empty string is passed in the third client argument; authentication is fixed to
            // SIMPLE_CRYPT and the device identity comes from the owning user.
            var client = new Client(sAdminUser, sAdminPwd, "", sUCServer, iPort, E_AUTHENTIFICATION_TYPE.SIMPLE_CRYPT,
                tlsSecurityOption, m_User.DeviceIdentifier, m_User.DeviceName);

            // On a failed connect the new client is discarded and m_User._Client keeps its
            // previous value, so an earlier session stays in place.
            if (!client.Connect(E_CLIENTAPPID.MOBILE_SDK, bServer2Server, out this.LastError))
            {
                m_User.LastError = LastError;
                m_Log.Error(m_User.LastError.GetError4Log());
                return false;
            }

            client._AdminController = new AdminController(client);
            client._AppointmentController = new Controller.AppointmentController(client);
            client._ActivityController = new Controller.ActivityController(client);
            client._ClientCapabilitiesController = new Controller.ClientCapabilitiesController(client);
            client._ServerSettingsController = new Controller.ServerSettingsController(client);

            m_User._Client = client;

            // The controllers are attached and the client stored on m_User before the admin login,
            // so a failed login leaves a connected client on m_User; Logoff still has to be called
            // to tear it down.
            bool bresult = m_User._Client._AdminController.Login(sAdminUser, sAdminPwd, out this.LastError);
            if (!bresult)
            {
                m_User.LastError = LastError;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return bresult;
        }

        /// <summary>
        /// called to log off admin user 
        /// </summary>
        /// <returns>true wenn erfolgreich</returns>
        public bool Logoff()
        {
            // Without a client there is nothing to tear down, so logging off twice, or before any
            // login, reports success.
            if (m_User._Client == null)
            {
                return true;
            }

            // Each controller is cleaned up before the connection is dropped; the null-conditional
            // calls cover a client whose controllers were never created because Connect failed.
            m_User._Client._AdminController?.CleanUp();
            m_User._Client._AppointmentController?.CleanUp();
            m_User._Client._ActivityController?.CleanUp();
            m_User._Client._ClientCapabilitiesController?.CleanUp();
            m_User._Client._ServerSettingsController?.CleanUp();
            m_User._Client.LogoffAndDisconnect();
            m_User.Logoff();

            return true;
        }

        /// <summary>
        /// checks if a existingUser exists
        /// </summary>
        /// <param name="userName">user name</param>
        /// <returns>bool</returns>
        public bool UserExists(string userName)
        {
            // The out error is read without a null check when the profile is null, so this relies
            // on the controller always supplying an error in that case.
            ErrorInfo error;
            UserProfile p = _AdminController.GetUserProfile(userName, out error);
            if (p == null)
            {
                // Error code 1 is treated as "user not found": it returns false without touching
                // LastError or logging, so LastError keeps whatever the previous call left there.
                if (error.lError == 1L)
                    return false;
                LastError = error;
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
                return false;
            }
            LastError = error;
            return true;
        }

        /// <summary>
        /// returns the UserProfile
        /// </summary>
        /// <param name="userName">user name</param>
        /// <returns>UserProfile</returns>
        public UserProfile GetUserProfile(string userName)
        {
            ErrorInfo error;
            UserProfile p = _AdminController.GetUserProfile(userName, out error);
            if (p == null)
            {
                // Same rule as UserExists: code 1 means "not found" and returns null silently,
                // while any other error is recorded and logged; callers cannot tell the two apart
                // from the null return alone.
                if (error.lError == 1L)
                    return null;
                LastError = error;
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
                return null;
            }
            LastError = error;
            return p;
        }

        /// <summary>
        /// returns a list of all UserProfiles
        /// </summary>
        /// <param name="filterOnlineState">enum to specify filter for online state</param>
        /// <param name="activeUsersOnly">bool specifies whether only active (true) or only disabled (false) users are returned</param>
        /// <returns>List<UserProfile></returns>
        public List<UserProfile> GetUserProfiles(E_USERPROFILE_FILTER filterOnlineState, bool activeUsersOnly)
        {
            ErrorInfo error;
            List<UserProfile> p = _AdminController.GetUserProfiles(filterOnlineState, activeUsersOnly, out error);
            // Unlike the profile lookups, success is judged by the error being null rather than by
            // the returned list, so any non-null error yields null even if a list came back.
            if (error != null)
            {
                if (error.lError == 1L)
                    return null;
                LastError = error;
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
                return null;
            }
            // LastError is cleared to null on success here, whereas the other methods store the
            // controller's error object even when the call succeeded.
            LastError = null;
            return p;
        }

        /// <summary>
        /// Add a new UserProfile
        /// </summary>
        /// <param name="userProfile">UserProfile created by user</param>
        /// <returns>bool</returns>
        public bool AddUserProfile(UserProfile userProfile)
        {
            ErrorInfo error;

            // Unlike the group methods, success is judged by the returned flag alone, and the
            // error object is stored in LastError even on success.
            bool bresult = _AdminController.AddUserProfile(userProfile, out error);
            if (!bresult)
            {
                LastError = error;
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
                return false;
            }
            LastError = error;
            return true;
        }

        /// <summary>
        /// Provides access to client capabilities for a specified user.
        /// </summary>
        /// <param name="contactID">UC Contact ID</param>
        /// <returns>ClientCapabilityData</returns>
        public ClientCapabilityData GetCapabilities(string contactID)
        {
            List<string> contactIds = new List<string>();
            contactIds.Add(contactID);

            // Wraps the list overload; an unknown contact or a failed request both give null here,
            // because a failure yields an empty list.
            var capabilities = GetCapabilities(contactIds);
            if (capabilities != null && capabilities.Count > 0)
            {
                return capabilities[0];
            }

            return null;
        }

        /// <summary>
        /// Get available capabilities for contacts
        /// </summary>
        /// <param name="contactIDs">UC Contact IDs</param>
        /// <returns>ClientCapabilityData</returns>
        public List<ClientCapabilityData> GetCapabilities(List<string> contactIDs)
        {
            List<ClientCapabilityData> capabilities;
            ErrorInfo error;
            bool result = m_User._Client._ClientCapabilitiesController.GetCapabilities(contactIDs, out capabilities, out error);
            if (!result)
            {
                m_User.LastError = error;
                m_Log.Error("Error in GetCapabilities {0} {1}", m_User.LastError, m_User.ToLogString());
                // On failure an empty list is returned instead of null, so callers can iterate
                // without a null check; LastError of this instance is not updated.
                capabilities = new List<ClientCapabilityData>();
            }
            return capabilities;
        }

        /// <summary>
        /// Creates a user link to ucServer
        /// </summary>
        /// <param name="sSIPaddress">SIP Adresse us ucServer</param>
        /// <param name="sUserName">Benutzername</param>
        /// <param name="sPassword">Benutzerkennwort</param>
        /// <param name="sPhoneNumber">optional: Telefonnummer for SIP destination</param>
        /// <param name="sPhoneNumberSecondary">optional: Sekundäre Telefonnummer  for SIP destination</param>
        /// <returns>true wenn erfolgreich erzeugt</returns>
        public bool CreateUser(string sSIPaddress, string sUserName, string sPassword, String sPhoneNumber, String sPhoneNumberSecondary, NetDatabaseContact remoteContact = null)
        {
            // An invalid SIP address is only logged; the profile is still built and sent, and a
            // null address throws on ToLower below.
            if (!SIPManager.IsSIPAddress(sSIPaddress))
            {
                m_Log.Error("Keine gültige SIP-Adresse angegeben: {0}", sSIPaddress);
            }

            ErrorInfo error;

            var p = new UserProfile();
            // The SIP URI is stored in lower case, so "Alice@Host" and "alice@host" end up as the
            // same account.
            p.sSIPUri = sSIPaddress.ToLower();
            p.sUserName = sUserName;
            p.sPassword = sPassword;
            p.eMonitorLineRights = E_LINEACCESS_USER_RIGHTS.LINEACCESS_CALLS;
            // New users always get this fixed set of global rights and call-only line monitoring;
            // nothing here lets a caller widen or narrow them.
            p.eUserStaticRights = E_GLOBAL_USERRIGHTS.SENDUSERUSER |
                E_GLOBAL_USERRIGHTS.WEB |
                E_GLOBAL_USERRIGHTS.USEPROCALL |
                E_GLOBAL_USERRIGHTS.USER_CTI |
                E_GLOBAL_USERRIGHTS.OFFLINE_MAIL |
                E_GLOBAL_USERRIGHTS.USER_PRESENCE |
                E_GLOBAL_USERRIGHTS.USER_VIEWJOURNAL;
            p.bEnabled = true;
            p.remoteContact = remoteContact;

            // Phone numbers are set only when non-empty, so an empty argument leaves the profile's
            // default value rather than writing an empty string.
            if (!string.IsNullOrEmpty(sPhoneNumber)) { p.sPhoneNumber = sPhoneNumber; }
            if (!string.IsNullOrEmpty(sPhoneNumberSecondary)) { p.sPhoneSecondary = sPhoneNumberSecondary; }

            bool bresult = _AdminController.AddUserProfile(p, out error);

            if (!bresult)
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }
            LastError = error;
            return bresult;
        }

        /// <summary>
        ///  Removes a user profile from the ucServer
        /// </summary>
        /// <param name="sSIPaddress">the SIP adress of the user in the mivolix system</param>
        /// <returns></returns>
        public bool RemoveUser(string sSIPaddress)
        {
            // As in CreateUser, an invalid address is only logged and the removal request is still
            // sent.
            if (!SIPManager.IsSIPAddress(sSIPaddress))
            {
                m_Log.Error("Keine gültige SIP-Adresse angegeben: [{0}]", sSIPaddress);
            }
            ErrorInfo error;

            // Only the lower-cased SIP URI and the user name derived from it identify the profile
            // to remove; the other fields keep their defaults.
            var p = new UserProfile();
            p.sSIPUri = sSIPaddress.ToLower();
            p.sUserName = Common.GetUsernameFromSIPAdresss(sSIPaddress);
            p.bEnabled = true;

            bool bresult = _AdminController.RemoveUserProfile(p, null, out error);
            if (!bresult)
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }
            LastError = error;
            return bresult;
        }

        /// <summary>
        /// registers a mobile device for the specified IMEI number
        /// </summary>
        /// <param name="sDeviceIMEI">IMEI number</param>
        /// <param name="sDevicePhoneNumber">Device phone number</param>
        /// <param name="sMonitorCrossRefID">Monitor cross reference ID</param>
        /// <param name="sGroupName">group name</param>
        /// <returns></returns>
        public bool MobileRegisterDevice(string sDeviceIMEI, string sDevicePhoneNumber, string sMonitorCrossRefID, string sGroupName)
        {
            ErrorInfo error;

            bool bresult = _AdminController.MobileRegisterDevice(sDeviceIMEI, sDevicePhoneNumber, sMonitorCrossRefID, sGroupName, out error);
            if (!bresult)
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            LastError = error;
            return bresult;
        }

        /// <summary>
        /// raises the CtiLineCallInformationChanged event or push callcontrol command
        /// </summary>
        /// <param name="arg">line call information event arguments</param>
        /// <returns></returns>
        public bool RaiseLineCallInformationChanged(CtiNotifyLineCallInformationChangedArgs arg)
        {
            ErrorInfo error;

            bool bresult = _AdminController.RaiseLineCallInformationChanged(arg, out error);
            if (!bresult)
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            LastError = error;
            return bresult;
        }

        /// <summary>
        /// Provides access to mivolix User Groups
        /// </summary>
        /// <returns>UC group profile</returns>
        public GroupProfile GetGroupProfileByGuid(string sGroupGUID)
        {
            ErrorInfo error = null;
            // The group GUID goes in the third argument with both boolean filters off; an empty
            // result returns null rather than an empty list.
            List<GroupProfile> filteredList = _AdminController.FindGroups(false, false, sGroupGUID, "", "", out error);

            // For group calls an error counts only when lResult is non-zero, and LastError of this
            // instance is never set, only m_User.LastError.
            if ((error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            // filteredList is dereferenced without a null check, so this relies on FindGroups
            // returning a list even when it reports an error.
            if (filteredList.Count > 0)
            {
                return filteredList[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Provides access to mivolix User Groups
        /// </summary>
        /// <returns>UC group list</returns>
        public List<GroupProfile> GetAllGroups()
        {
            ErrorInfo error = null;
            // The first flag set and the second cleared asks for all groups, where
            // GetAllEnabledGroups below uses the opposite combination.
            List<GroupProfile> allGroups = _AdminController.FindGroups(true, false, "", "", "", out error);

            if ((error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return allGroups;
        }

        /// <summary>
        /// Provides access to UserGroups not deleted which are active
        /// </summary>
        /// <returns>UC group list</returns>
        public List<GroupProfile> GetAllEnabledGroups()
        {
            ErrorInfo error = null;
            List<GroupProfile> allEnabledGroups = _AdminController.FindGroups(false, true, "", "", "", out error);

            if ((error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return allEnabledGroups;
        }

        /// <summary>
        /// Sets a GroupProfile
        /// </summary>
        /// <returns>true if succeeded</returns>
        public bool UpdateGroupProfile(GroupProfile grpProfile)
        {
            ErrorInfo error = null;
            bool success = _AdminController.SetGroupProfile(grpProfile, out error);

            // The returned flag is passed through unchanged; the error is only logged when it
            // carries a non-zero lResult, independent of success.
            if ((error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return success;
        }

        /// <summary>
        /// Creates a new GroupProfile
        /// </summary>
        /// <returns>true if succeeded</returns>
        public bool CreateNewGroupProfile(GroupProfile grpProfile)
        {
            ErrorInfo error = null;
            bool success = _AdminController.AddGroupProfile(grpProfile, out error);

            if ((error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return success;
        }

        /// <summary>
        /// Removes a GroupProfile
        /// </summary>
        /// <returns>true if succeeded</returns>
        public bool RemoveGroupProfile(GroupProfile grpProfile)
        {
            ErrorInfo error = null;
            bool success = _AdminController.RemoveGroupProfile(grpProfile, out error);

            if ((error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return success;
        }

        /// <summary>
        /// Provides access to UserManagerSettings
        /// </summary>
        /// <param name="userManagerSettings">UserManagerSettings</param>
        /// <returns>bool</returns>
        public bool GetUserManagerSettings(out UserManagerSettings userManagerSettings)
        {
            ErrorInfo error = null;
            bool bresult = _AdminController.GetUserManagerSettings(out userManagerSettings, out error);

            // Logging here needs all three: a false result, an error object and a non-zero
            // lResult, so a failure with lResult 0 is returned silently.
            if ((!bresult) && (error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return bresult;
        }

        /// <summary>
        /// Provides access to DatabaseManagerSettings
        /// </summary>
        /// <param name="databaseManagerSettings">DatabaseManagerSetting</param>
        /// <returns></returns>
        public bool GetDatabaseManagerSettings(out DatabaseManagerSettings databaseManagerSettings)
        {
            ErrorInfo error = null;
            bool bresult = _AdminController.GetDatabaseManagerSettings(out databaseManagerSettings, out error);

            if ((!bresult) && (error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return bresult;
        }

        /// <summary>
        /// Register as provider of a specified Activity source
        /// </summary>
        /// <param name="strSourceID">ID of the Activity source to register as a provider of</param>
        /// <returns></returns>
        public bool RegisterAsActivitySource(String strSourceID)
        {
            ErrorInfo error = null;
            bool bresult = _AdminController.RegisterAsActivitySource(strSourceID, out error);

            if ((!bresult) && (error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return bresult;
        }

        /// <summary>
        /// Unregister as provider of a specified Activity source
        /// </summary>
        /// <param name="strSourceID">ID of the Activity source to unregister as a provider of</param>
        /// <returns></returns>
        public bool UnregisterAsActivitySource(String strSourceID)
        {
            ErrorInfo error = null;
            bool bresult = _AdminController.UnregisterAsActivitySource(strSourceID, out error);

            if ((!bresult) && (error != null) && (error.lResult != 0))
            {
                m_User.LastError = error;
                m_Log.Error(m_User.LastError.GetError4Log());
            }

            return bresult;
        }
    }
}
