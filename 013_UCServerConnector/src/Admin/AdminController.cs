/*
 * Turns administrative requests into ASN.1 remote operation calls on the client's protocol object
 * and reports each outcome through a return value plus an ErrorInfo out parameter. The requests
 * cover login, reading and changing user and group profiles, reading settings, registering a
 * mobile device, sending a call-information event and registering as an activity source. Each
 * method builds an argument object, sends it over m_Connection.protocol while holding _syncroot,
 * then switches on the E_PROTOCOLERROR code. ERR_OK yields the result, ERR_ASN1 wraps the
 * service's error object, and any other code becomes a ROSE-source ErrorInfo. error4User is
 * cleared at the start of every call, so a non-null value means that call failed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NLog;

using Jallavik.Shared.Common;
using UCServerConnector.Controller;
using ENetCLRLib;
using ENetASNLibV4;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Admin
{
    /// <summary>
    /// Represents a controller to all method calls concerning the user management.
    /// This class is not thread-safe.
    /// </summary>
    internal class AdminController : ControllerBase
    {
        /// <summary>
        /// One NLog logger is shared by all instances. Each debug line is guarded by
        /// IsDebugEnabled, so m_Client.ToLogString() is only evaluated when debug logging is on.
        /// Error lines always build the log string.
        /// </summary>
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Initializes a new instance of the <see cref="AdminController"/> class.
        /// </summary>
        /// <param name="client">The client.</param>
        internal AdminController(Client client)
            :base(client)
        {
            // This check runs only after the base constructor has already been handed client, so
            // it guards this class's own use of the client rather than the base call.
            if (client == null)
                throw new ArgumentNullException("client");
        }

        /// <summary>
        /// Login for an administrative client connection.
        /// </summary>
        /// <param name="adminuser">The admin user.</param>
        /// <param name="adminpwd">The admin password.</param>
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>
        /// <returns></returns>
        public bool Login(string adminuser, string adminpwd, out ErrorInfo error4User)
        {
            // The whole request, from building the argument to reading the result, runs under
            // _syncroot. Two threads sharing this controller therefore send their admin calls one
            // at a time over the same connection.
            lock (_syncroot)
            {
                bool bLoginOK = false;
                error4User = null;
                long lRetVal4ROSE;
                // The result and error objects are created empty and handed to the invoke, which
                // fills whichever one matches the outcome. They are read only after the call
                // returns.
                AsnAdminLoginArgument asn4Request = new AsnAdminLoginArgument();
                AsnAdminLoginResult asn4Result = new AsnAdminLoginResult();
                AsnRequestError asn4Error = new AsnRequestError();

                // The password is not a plain field. It goes into a separate choice object set
                // through Set_u8sAdminPassword, which is then attached to the argument. The user
                // name is assigned directly. EnsureAsn1String wraps both strings.
                AsnAdminLoginArgument_adminPassword adminpassword = new AsnAdminLoginArgument_adminPassword();
                adminpassword.Set_u8sAdminPassword( Common.EnsureAsn1String(adminpwd) );
                asn4Request.u8sAdminUsername = Common.EnsureAsn1String(adminuser);
                asn4Request.adminPassword = adminpassword;

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminLogin {0}", m_Client.ToLogString());

                // The return value is a transport-level code. Even when it is ERR_OK, the login
                // can still have been refused, which is why the server's own result enum is
                // checked next.
                lRetVal4ROSE = m_Connection.protocol.Invoke_asnAdminLogin(asn4Request, asn4Result, asn4Error, -1);

                // There are three outcomes. ERR_OK means the server answered and its result code
                // decides success. ERR_ASN1 means the server sent back an error object. Any other
                // code is a protocol failure reported with the library's error text.
                switch( (E_PROTOCOLERROR)lRetVal4ROSE )
                {
                    case E_PROTOCOLERROR.ERR_OK:
                        // Only ADMIN_LR_SUCCESSFUL sets bLoginOK. For every other result value the
                        // method still returns through the ERR_OK branch, with false and a filled
                        // error4User, and writes nothing to the error log.
                        switch(asn4Result.result.mValue)
                        {
                            case (int) AsnAdminLoginResult_resultEnum.ADMIN_LR_SUCCESSFUL:
                                bLoginOK = true;
                                break;

                            // Rejected credentials are reported as an application-source error
                            // with the fixed codes -13 and -1000 and a fixed message. Callers can
                            // tell this case apart from protocol errors by its source.
                            case (int) AsnAdminLoginResult_resultEnum.ADMIN_LR_INVALID_USER_CREDENTIALS:
                                error4User = new ErrorInfo(
                                    -13L,       // Error code in ErrorSource
                                    -1000L,  // SubError code
                                    "invalid credentials",       // Message
                                    E_ERRORSOURCE.ERRORSOURCE_APP); // Error source
                                break;

                            // For any other login result, the code field carries lRetVal, which is
                            // the ERR_OK value on this path. The sub-code carries the server's
                            // result value, so the actual reason is found in the sub-code.
                            default:
                                error4User = new ErrorInfo(
                                    lRetVal4ROSE,                       // Error code in ErrorSource
                                    (long)asn4Result.result.mValue,     // SubError code
                                    "admin login error",                // Message
                                    E_ERRORSOURCE.ERRORSOURCE_ROSE);    // Error source
                                break;
                        }
                        // This return covers all three inner cases: true only after
                        // ADMIN_LR_SUCCESSFUL, otherwise false with error4User set.
                        return bLoginOK;

                    // The ErrorInfo built from asn4Error carries the error details the server
                    // sent. It is logged together with the client's log string so failures can be
                    // traced to a connection.
                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal4ROSE, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    // Codes other than ERR_OK and ERR_ASN1 use the code as both error and
                    // sub-error, and the message is prefixed with "ROSE_Error: " and the text from
                    // SnaccROSEBase.GetErrorString.
                    default:
                        error4User = new ErrorInfo(lRetVal4ROSE, lRetVal4ROSE, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal4ROSE), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Retrieves a user profile for the specified UC Pro user name.
        /// </summary>
        /// <param name="clientUserName">Name of the client user.</param>
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>
        /// <returns></returns>
        public UserProfile GetUserProfile(string clientUserName, out ErrorInfo error4User)
        {
            // As in Login, the lock covers building, sending and reading the reply.
            lock (_syncroot)
            {
                error4User = null;

                AsnAdminGetUserProfileArgument asn4Arg = new AsnAdminGetUserProfileArgument();
                AsnAdminGetUserProfileResult asn4Result = new AsnAdminGetUserProfileResult();
                AsnAdminGetUserProfileError asn4Error = new AsnAdminGetUserProfileError();

                // After the domain part is stripped, the bare name is stored as element 2 of the
                // identifier choice. No other element of that choice is set here, so the lookup is
                // always by this name.
                long lRetVal;

                // Remove domain info from string. 
                // Domain Backwards compatibility wrt V4 Protocol V108
                clientUserName = Common.GetUsernameFromSIPAdresss(clientUserName);

                // Build argument 
                asn4Arg.identifier = new AsnAdminGetUserProfileArgument_identifier();
                (asn4Arg.identifier as Com.Garlabex.Asn1.Runtime.Asn1Choice).SetElement(2 , Common.EnsureAsn1String(clientUserName));
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminGetUserProfile {0}", m_Client.ToLogString());

                // The call blocks until it returns a code, and asn4Result or asn4Error is read
                // afterwards.
                lRetVal = m_Connection.protocol.Invoke_asnAdminGetUserProfile(asn4Arg, asn4Result, asn4Error, -1);

                switch( (E_PROTOCOLERROR)lRetVal )
                {
                    case E_PROTOCOLERROR.ERR_OK:
                        UserProfile userProfile = null;
                        // A successful call can still carry no profile. In that case the method
                        // returns null with error4User left null. A caller can only tell "not
                        // found" apart from a failure by checking error4User.
                        if (asn4Result.userProfile != null)
                            userProfile = new UserProfile(asn4Result.userProfile);

                         // A non-null userProfile is wrapped in a new UserProfile built from the
                         // ASN.1 object. The wrapper is what callers receive.
                         return userProfile;

                    // Returns null with error4User set, the same value as the "no profile" case
                    // above but with the error filled in.
                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;

                    // Protocol-level failures also return null. The ROSE error text goes into both
                    // the ErrorInfo and the error log.
                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;
                }
            }
        }

        /// <summary>
        /// Retrieves the user profiles from database.
        /// </summary>
        /// <param name="filterOnlineState">Filters for user profiles with the defined online state.</param>
        /// <param name="activeUsersOnly">True, if only active users shall be returned.</param>
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>
        /// <returns></returns>
        public List<UserProfile> GetUserProfiles(E_USERPROFILE_FILTER filterOnlineState, bool activeUsersOnly, out ErrorInfo error4User)
        {
            // The list request holds the lock for its whole round trip, like the single-profile
            // lookup.
            lock (_syncroot)
            {
                error4User = null;

                AsnAdminGetUserProfilesArgument asn4Arg = new AsnAdminGetUserProfilesArgument();
                AsnAdminGetUserProfilesResult asn4Result = new AsnAdminGetUserProfilesResult();
                AsnAdminGetUserProfilesError asn4Error = new AsnAdminGetUserProfilesError();

                long lRetVal;

                // The flag travels as an ASN.1 integer: true is sent as 1 and false as 0.
                asn4Arg.iActiveUsersOnly = new Com.Garlabex.Asn1.Runtime.Asn1Integer(activeUsersOnly ? 1 : 0);
                // The filter enum is sent as its underlying integer, so the enum's numeric values
                // must match what the server expects.
                asn4Arg.iFilterOnlineState = new Com.Garlabex.Asn1.Runtime.Asn1Integer((int)filterOnlineState);
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminGetUserProfiles {0}", m_Client.ToLogString());

                // As with the other requests, the reply is read only after this call returns a
                // code.
                lRetVal = m_Connection.protocol.Invoke_asnAdminGetUserProfiles(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:

                        // A fresh list is built for every call, so callers get a list they can
                        // change without affecting later calls.
                        List<UserProfile> m_lstUserProfiles = new List<UserProfile>();

                        // If the server sends no userProfiles sequence, the loop is skipped and an
                        // empty list is returned. That is how "no matches" looks, as opposed to
                        // the null returned on failure.
                        if (asn4Result.userProfiles != null)
                        {
                            // Each element is wrapped in a UserProfile in the order the server
                            // sent it. For example, three AsnUserProfile entries give a list of
                            // three.
                            for (int i = 0; i < asn4Result.userProfiles.elements.Length; ++i)
                            {
                                AsnUserProfile asnUserProfile = asn4Result.userProfiles.elements[i];
                                m_lstUserProfiles.Add(new UserProfile(asnUserProfile));

                            }
                        }
                        // Success always returns a list, never null, even when it is empty.
                        return m_lstUserProfiles;

                    // On failure null is returned instead of a list, so callers must check for
                    // null or error4User before iterating.
                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;

                    // Protocol failures likewise return null after logging the ROSE error text.
                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;
                }
            }
        }

        /// <summary>
        /// Adds a new user profile to the database.
        /// </summary>
        /// <param name="asnUserprofile">The UserProfile to add.</param>
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>        
        /// <returns>True if successful, otherwise false.</returns>
        internal bool AddUserProfile(UserProfile asnUserprofile, out ErrorInfo error4User)
        {
            // Adding a profile is a single request-reply under the lock. The reply carries no data
            // that the method reads.
            lock (_syncroot)
            {
                error4User = null;

                AsnAdminAddUserProfileArgument asn4Arg = new AsnAdminAddUserProfileArgument();
                AsnAdminAddUserProfileResult asn4Result = new AsnAdminAddUserProfileResult();
                AsnAdminAddUserProfileError asn4Error = new AsnAdminAddUserProfileError();

                long lRetVal;

                // The UserProfile is turned into its ASN.1 form with GetAsnObject. A null
                // asnUserprofile throws here, before anything is sent.
                asn4Arg.userProfile = asnUserprofile.GetAsnObject();
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminAddUserProfile {0}", m_Client.ToLogString());

                // The asn4Result object is passed in but never read. Only the return code decides
                // the outcome.
                lRetVal = m_Connection.protocol.Invoke_asnAdminAddUserProfile(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    // ERR_OK alone means the server accepted the new profile, and true is returned
                    // with error4User null.
                    case E_PROTOCOLERROR.ERR_OK:

                        return true;

                    // An error reply from the server becomes the ErrorInfo and false is returned.
                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Removes the user profile from the database.
        /// </summary>
        /// <param name="userProfile">The UserProfile to remove.</param>
        /// <param name="parameters">The optional parameters, required by the remote procedure 'asn.admin.RemoveUserProfile'.</param>
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>
        /// <returns>True if successful, otherwise false.</returns>
        internal bool RemoveUserProfile(UserProfile userProfile, OptionalParameters parameters, out ErrorInfo error4User)
        {
            // This public-facing overload only converts its arguments. The profile always goes
            // through GetAsnObject. The optional parameters are converted only when present, and a
            // null parameters object is passed on as a null optionalParams field. The private
            // overload does the locking and sending.
            return RemoveUserProfile(userProfile.GetAsnObject(), parameters == null ? null : parameters.GetAsnObject(), out error4User);
            }


        /// <summary>
        /// Removes the user profile from the database.
        /// </summary>
        /// <param name="asnUserprofile">The UserProfile to remove.</param>
        /// <param name="parameters">The params.</param>
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>      
        /// <returns>True if successful, otherwise false.</returns>
        private bool RemoveUserProfile(AsnUserProfile asnUserprofile, AsnOptionalParameters parameters, out ErrorInfo error4User)
        {
            // The lock is taken here rather than in the wrapper above, so the conversions there
            // run outside it.
            lock (_syncroot)
            {
                error4User = null;

                AsnAdminRemoveUserProfileArgument asn4Arg = new AsnAdminRemoveUserProfileArgument();
                AsnAdminRemoveUserProfileResult asn4Result = new AsnAdminRemoveUserProfileResult();
                AsnAdminRemoveUserProfileError asn4Error = new AsnAdminRemoveUserProfileError();

                long lRetVal;

                // The ASN.1 profile is sent as given. Which fields the server uses to identify the
                // profile to remove is decided on the server side.
                asn4Arg.userProfile = asnUserprofile;
                // This may be null when the caller gave no OptionalParameters.
                asn4Arg.optionalParams = parameters;
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminRemoveUserProfile {0}", m_Client.ToLogString());

                // This call follows the same blocking request-reply pattern as AddUserProfile.
                lRetVal = m_Connection.protocol.Invoke_asnAdminRemoveUserProfile(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    // As with adding, nothing from asn4Result is read. ERR_OK alone means success.
                    case E_PROTOCOLERROR.ERR_OK:

                        return true;

                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Searches group profiles using one of five filters chosen from the arguments in a fixed
        /// order. Unlike the user queries, it always returns a list, which is empty on any failure,
        /// so error4User is the only way to tell a failed search from one with no matches.
        /// </summary>
        internal List<GroupProfile> FindGroups(bool bAllGroups, bool bEnabledGroups, string sGroupGUID, string sGroupsDNPath, string sGroupName, out ErrorInfo error4User)
        {
            lock (_syncroot)
            {
                // The list is created before the request, so every exit path, including failures,
                // returns this same list. The initial capacity of 1 only sizes the first
                // allocation.
                List<GroupProfile> lstGroupProfiles = new List<GroupProfile>(1);

                error4User = null;

                AsnAdminFindGroupProfilesArgument asn4Arg = new AsnAdminFindGroupProfilesArgument();
                AsnAdminFindGroupProfilesResult asn4Result = new AsnAdminFindGroupProfilesResult();
                AsnRequestError asn4Error = new AsnRequestError();

                long lRetVal;
                // The string parameter defaults to an empty string. The two flag-based filters
                // leave it that way, while the other branches replace it.
                asn4Arg.u8sStringParameter = Common.EnsureAsn1String("");

                // Filters are chosen by priority, and only the first matching condition applies.
                // bAllGroups sends filter 1, bEnabledGroups sends 0, a non-empty DN path sends 2,
                // a non-empty name sends 3, and otherwise 4 with the GUID. For example, both flags
                // false, sGroupsDNPath "" and sGroupName "Sales" sends filter 3 with "Sales".
                // sGroupsDNPath and sGroupName are read through .Length, so a null value in a
                // branch that is reached throws a NullReferenceException.
                if (bAllGroups == true)
                {
                    asn4Arg.iSearchFilter = new Com.Garlabex.Asn1.Runtime.Asn1Integer(1);
                }
                else if (bEnabledGroups == true)
                {
                    asn4Arg.iSearchFilter = new Com.Garlabex.Asn1.Runtime.Asn1Integer(0);
                }
                else if (sGroupsDNPath.Length > 0)
                {
                    // The DN path is checked before the name, so when both are given only the DN
                    // path is searched.
                    asn4Arg.iSearchFilter = new Com.Garlabex.Asn1.Runtime.Asn1Integer(2);
                    asn4Arg.u8sStringParameter = Common.EnsureAsn1String(sGroupsDNPath);
                }
                else if (sGroupName.Length > 0)
                {
                    // The name is used only when both flags are false and the DN path is empty.
                    asn4Arg.iSearchFilter = new Com.Garlabex.Asn1.Runtime.Asn1Integer(3);
                    asn4Arg.u8sStringParameter = Common.EnsureAsn1String(sGroupName);    
                }
                else
                {
                    // This is the fallback, and the GUID is sent whatever its value, even an empty
                    // string.
                    asn4Arg.iSearchFilter = new Com.Garlabex.Asn1.Runtime.Asn1Integer(4);
                    asn4Arg.u8sStringParameter = Common.EnsureAsn1String(sGroupGUID);
                }

                // The debug line is written before the request is sent, inside the lock.
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminFindGroupProfiles {0}", m_Client.ToLogString());

                // This call uses the shared AsnRequestError type for its error object rather than
                // an operation-specific one.
                lRetVal = m_Connection.protocol.Invoke_asnAdminFindGroupProfiles(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:
                        // Each returned AsnGroupProfile is wrapped in a GroupProfile and appended
                        // in server order. A missing listGroupProfiles leaves the list empty.
                        if (asn4Result.listGroupProfiles != null)
                        {
                            for (int i = 0; i < asn4Result.listGroupProfiles.elements.Length; ++i)
                            {
                                AsnGroupProfile asnGroupProfile = asn4Result.listGroupProfiles.elements[i];
                                GroupProfile newGroupProfile = new GroupProfile(asnGroupProfile);
                                lstGroupProfiles.Add(newGroupProfile);
                            }
                        }
                        // This is the same list object created at the top of the method.
                        return lstGroupProfiles;

                    // After a server error the method returns the list, which is still empty,
                    // instead of null. Callers must check error4User.
                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return lstGroupProfiles;

                    // Protocol failures also return the empty list, after logging the ROSE error
                    // text.
                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return lstGroupProfiles;
                }
            }
        }

        /// <summary>
        /// Sends a changed group profile in its ASN.1 form and reports only whether the call
        /// returned ERR_OK.
        /// </summary>
        internal bool SetGroupProfile(GroupProfile grpProfile, out ErrorInfo error4User)
        {
            lock (_syncroot)
            {
                error4User = null;

                AsnAdminSetGroupProfileArgument asn4Arg = new AsnAdminSetGroupProfileArgument();
                AsnAdminSetGroupProfileResult asn4Result = new AsnAdminSetGroupProfileResult();
                AsnRequestError asn4Error = new AsnRequestError();

                long lRetVal;

                // A null grpProfile throws here, before the lock is released and before any
                // request is sent.
                asn4Arg.groupProfile = grpProfile.GetAsnObject();
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminSetGroupProfile {0}", m_Client.ToLogString());

                // The reply object is filled in by the call but never read afterwards.
                lRetVal = m_Connection.protocol.Invoke_asnAdminSetGroupProfile(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:

                        return true;

                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Creates a group profile on the server. It follows the same request-reply pattern as
        /// SetGroupProfile and differs only in the operation invoked.
        /// </summary>
        internal bool AddGroupProfile(GroupProfile grpProfile, out ErrorInfo error4User)
        {
            lock (_syncroot)
            {
                error4User = null;

                AsnAdminAddGroupProfileArgument asn4Arg = new AsnAdminAddGroupProfileArgument();
                AsnAdminAddGroupProfileResult asn4Result = new AsnAdminAddGroupProfileResult();
                AsnRequestError asn4Error = new AsnRequestError();

                long lRetVal;

                // The whole group profile is converted and sent. No fields are checked on this
                // side before sending.
                asn4Arg.groupProfile = grpProfile.GetAsnObject();
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminAddGroupProfile {0}", m_Client.ToLogString());

                lRetVal = m_Connection.protocol.Invoke_asnAdminAddGroupProfile(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:

                        return true;

                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Deletes a group profile. The full ASN.1 profile is sent, as with set and add.
        /// </summary>
        internal bool RemoveGroupProfile(GroupProfile grpProfile, out ErrorInfo error4User)
        {
            lock (_syncroot)
            {
                error4User = null;

                AsnAdminRemoveGroupProfileArgument asn4Arg = new AsnAdminRemoveGroupProfileArgument();
                AsnAdminRemoveGroupProfileResult asn4Result = new AsnAdminRemoveGroupProfileResult();
                AsnRequestError asn4Error = new AsnRequestError();

                long lRetVal;

                // The conversion runs inside the lock, like the other group calls.
                asn4Arg.groupProfile = grpProfile.GetAsnObject();
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnAdminRemoveGroupProfile {0}", m_Client.ToLogString());

                lRetVal = m_Connection.protocol.Invoke_asnAdminRemoveGroupProfile(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:

                        return true;

                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Reads the user manager settings. Unlike most methods here, only the invoke itself is
        /// locked, while building the argument, debug logging and wrapping the result run outside
        /// _syncroot.
        /// </summary>
        internal bool GetUserManagerSettings(out UserManagerSettings userManagerSettings, out ErrorInfo error4User)
        {
            // Both out values start as null, so on every failure path userManagerSettings stays
            // null.
            userManagerSettings = null;
            error4User = null;

            AsnGetUserManagerSettingsArgument asn4Arg = new AsnGetUserManagerSettingsArgument();
            AsnGetUserManagerSettingsResult asn4Result = new AsnGetUserManagerSettingsResult();
            AsnGetUserManagerSettingsError asn4Error = new AsnGetUserManagerSettingsError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnGetUserManagerSettings {0}", m_Client.ToLogString());

            long RetVal;
            // The lock covers just the round trip on the shared connection. The reply objects are
            // local, so reading them after the lock is released does not touch shared state.
            lock (_syncroot)
                RetVal = m_Connection.protocol.Invoke_asnGetUserManagerSettings(asn4Arg, asn4Result, asn4Error, -1);

            // The inline comments below describe each branch. Only the ERR_OK branch assigns
            // userManagerSettings.
            switch ((E_PROTOCOLERROR)RetVal)
            {
                case E_PROTOCOLERROR.ERR_OK:    // regular request answer        
                    // The settings object is built from the whole asn4Result reply.
                    userManagerSettings = new UserManagerSettings(asn4Result);
                    return true;
                case E_PROTOCOLERROR.ERR_ASN1:  // service returned an error
                    error4User = new ErrorInfo(RetVal, asn4Error);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default: // service provider returned an internal error (e.g. timeout)
                    error4User = new ErrorInfo(RetVal, RetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(RetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }

        /// <summary>
        /// Reads the database manager settings using the same narrow locking as
        /// GetUserManagerSettings, but with the shared AsnRequestError type for the error reply.
        /// </summary>
        internal bool GetDatabaseManagerSettings(out DatabaseManagerSettings databaseManagerSettings, out ErrorInfo error4User)
        {
            databaseManagerSettings = null;
            error4User = null;

            AsnGetDatabaseManagerSettingsArgument asn4Arg = new AsnGetDatabaseManagerSettingsArgument();
            AsnGetDatabaseManagerSettingsResult asn4Result = new AsnGetDatabaseManagerSettingsResult();
            AsnRequestError asn4Error = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnGetDatabaseManagerSettings {0}", m_Client.ToLogString());

            long RetVal;
            // Only the invoke holds _syncroot. Everything before and after it works on local
            // objects.
            lock (_syncroot)
                RetVal = m_Connection.protocol.Invoke_asnGetDatabaseManagerSettings(asn4Arg, asn4Result, asn4Error, -1);

            switch ((E_PROTOCOLERROR)RetVal)
            {
                case E_PROTOCOLERROR.ERR_OK:    // regular request answer        
                    // databaseManagerSettings is set only here, so it is non-null exactly when
                    // true is returned.
                    databaseManagerSettings = new DatabaseManagerSettings(asn4Result);
                    return true;

                case E_PROTOCOLERROR.ERR_ASN1:  // service returned an error
                    error4User = new ErrorInfo(RetVal, asn4Error);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:                        // service provider returned an internal error (e.g. timeout)
                    error4User = new ErrorInfo(RetVal, RetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(RetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }

        /// <summary>
        /// Registers a mobile device by sending its IMEI, phone number, monitor cross-reference ID
        /// and group name. Every other field of the argument is filled with an empty or
        /// default-constructed value before the request goes out.
        /// </summary>
        internal bool MobileRegisterDevice(string sDeviceIMEI, string sDevicePhoneNumber, string sMonitorCrossRefID, string sGroupName, out ErrorInfo error4User)
        {
            lock (_syncroot)
            {              

                error4User = null;

                // The four caller-supplied strings are wrapped with EnsureAsn1String before the
                // null checks below run.
                AsnMobileRegisterDeviceArgument asn4Arg = new AsnMobileRegisterDeviceArgument();
                asn4Arg.u8sDeviceIMEI = Common.EnsureAsn1String(sDeviceIMEI);
                asn4Arg.u8sDevicePhoneNumber = Common.EnsureAsn1String(sDevicePhoneNumber);
                asn4Arg.u8sGroupName = Common.EnsureAsn1String(sGroupName);
                asn4Arg.u8sMonitorCrossRefID = Common.EnsureAsn1String(sMonitorCrossRefID);

                AsnMobileRegisterDeviceResult asn4Result = new AsnMobileRegisterDeviceResult();
                AsnMobileRegisterDeviceError asn4Error = new AsnMobileRegisterDeviceError();

                // Each field still null gets a default-constructed ASN.1 integer or an empty
                // string, so the argument sent carries a value in every field listed here. The
                // checks on the four fields assigned above only have an effect if EnsureAsn1String
                // returned null for them.
                if (asn4Arg.iForwardFeaturesPBX == null)
                    asn4Arg.iForwardFeaturesPBX = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.iLineFeatures == null)
                    asn4Arg.iLineFeatures = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.u8sNetworkAvailable == null)
                    asn4Arg.u8sNetworkAvailable = Common.EnsureAsn1String("");
                if (asn4Arg.u8sGroupName == null)
                    asn4Arg.u8sGroupName = Common.EnsureAsn1String("");
                if (asn4Arg.u8sDevicePhoneNumber == null)
                    asn4Arg.u8sDevicePhoneNumber = Common.EnsureAsn1String("");
                if (asn4Arg.u8sUserIMSI == null)
                    asn4Arg.u8sUserIMSI = Common.EnsureAsn1String("");
                if (asn4Arg.u8sDeviceIMEI == null)
                    asn4Arg.u8sDeviceIMEI = Common.EnsureAsn1String("");
                if (asn4Arg.iRegisterType == null)
                    asn4Arg.iRegisterType = new Com.Garlabex.Asn1.Runtime.Asn1Integer();

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnMobileRegisterDevice {0}", m_Client.ToLogString());

                // The result object is passed to the call but not read afterwards. Success is
                // judged only by the return code.
                long lRetVal = m_Connection.protocol.Invoke_asnMobileRegisterDevice(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:
                        return true;

                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Sends a line call-information-changed event built from the caller's event args. Unlike
        /// the Invoke calls, it has no result or error object, so only the send status is reported.
        /// </summary>
        internal bool RaiseLineCallInformationChanged(CtiNotifyLineCallInformationChangedArgs arg, out ErrorInfo error4User)
        {
            lock (_syncroot)
            {
                error4User = null;

                AsnCtiNotifyLineCallInformationChangedArgument asn4Arg;
                // GetAsnObject supplies the ASN.1 argument. A null arg, or an argument whose
                // callinformation is null, throws a NullReferenceException in the lines below.
                asn4Arg = arg.GetAsnObject();

                // Every optional call-information field that is null is replaced with a
                // default-constructed boolean, integer or time object, or an empty string. As a
                // result the event always carries each of these fields.
                if (asn4Arg.callinformation.bIsUnknownHoldContact == null)
                    asn4Arg.callinformation.bIsUnknownHoldContact = new Com.Garlabex.Asn1.Runtime.Asn1Boolean();
                if (asn4Arg.callinformation.utcCallDisconnected == null)
                    asn4Arg.callinformation.utcCallDisconnected = new AsnSystemTime();
                if (asn4Arg.callinformation.utcCallConnected == null)
                    asn4Arg.callinformation.utcCallConnected = new AsnSystemTime();
                if (asn4Arg.callinformation.utcCallCreated == null)
                    asn4Arg.callinformation.utcCallCreated = new AsnSystemTime();
                if (asn4Arg.callinformation.u8sTrackerID == null)
                    asn4Arg.callinformation.u8sTrackerID = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.u8sNote == null)
                    asn4Arg.callinformation.u8sNote = Common.EnsureAsn1String("");
                // projectPinRule must exist before its own fields are checked, so a missing rule
                // is created here first and then filled field by field below.
                if (asn4Arg.callinformation.projectPinRule == null)
                    asn4Arg.callinformation.projectPinRule = new AsnProjectPinRule();
                // These sub-field defaults also apply to a rule that was supplied with some fields
                // unset, not only to a rule just created above.
                if (asn4Arg.callinformation.projectPinRule.u8sUserEnteredUserID == null)
                    asn4Arg.callinformation.projectPinRule.u8sUserEnteredUserID = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.projectPinRule.u8sUserEnteredPin == null)
                    asn4Arg.callinformation.projectPinRule.u8sUserEnteredPin = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.projectPinRule.u8sLocationID == null)
                    asn4Arg.callinformation.projectPinRule.u8sLocationID = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.projectPinRule.bAssociatedCallIsPrivateCall == null)
                    asn4Arg.callinformation.projectPinRule.bAssociatedCallIsPrivateCall = new Com.Garlabex.Asn1.Runtime.Asn1Boolean();
                if (asn4Arg.callinformation.projectPinRule.iProjectType == null)
                    asn4Arg.callinformation.projectPinRule.iProjectType = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.callinformation.projectPinRule.u8sProjectPin == null)
                    asn4Arg.callinformation.projectPinRule.u8sProjectPin = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.projectPinRule.u8sProjectName == null)
                    asn4Arg.callinformation.projectPinRule.u8sProjectName = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.iRemoteContactSource == null)
                    asn4Arg.callinformation.iRemoteContactSource = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.callinformation.u8sRemoteNumberSC == null)
                    asn4Arg.callinformation.u8sRemoteNumberSC = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.u8sLocalNumberSC == null)
                    asn4Arg.callinformation.u8sLocalNumberSC = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.u8sConferenceCtlrID == null)
                    asn4Arg.callinformation.u8sConferenceCtlrID = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.bConferenceCtlr == null)
                    asn4Arg.callinformation.bConferenceCtlr = new Com.Garlabex.Asn1.Runtime.Asn1Boolean();
                if (asn4Arg.callinformation.iCallRecordingState == null)
                    asn4Arg.callinformation.iCallRecordingState = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.callinformation.bCallerIDBlocked == null)
                    asn4Arg.callinformation.bCallerIDBlocked = new Com.Garlabex.Asn1.Runtime.Asn1Boolean();
                if (asn4Arg.callinformation.bInternal == null)
                    asn4Arg.callinformation.bInternal = new Com.Garlabex.Asn1.Runtime.Asn1Boolean();
                if (asn4Arg.callinformation.bOutbound == null)
                    asn4Arg.callinformation.bOutbound = new Com.Garlabex.Asn1.Runtime.Asn1Boolean();
                if (asn4Arg.callinformation.iFeatures == null)
                    asn4Arg.callinformation.iFeatures = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.callinformation.iDisconnectedReason == null)
                    asn4Arg.callinformation.iDisconnectedReason = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.callinformation.iCallType == null)
                    asn4Arg.callinformation.iCallType = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.callinformation.iCallState == null)
                    asn4Arg.callinformation.iCallState = new Com.Garlabex.Asn1.Runtime.Asn1Integer();
                if (asn4Arg.callinformation.u8sConnectionID == null)
                    asn4Arg.callinformation.u8sConnectionID = Common.EnsureAsn1String("");
                if (asn4Arg.callinformation.u8sLinePhoneNumber == null)
                    asn4Arg.callinformation.u8sLinePhoneNumber = Common.EnsureAsn1String("");

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Event_asnCtiNotifyLineCallInformationChanged {0}", m_Client.ToLogString());

                // The Event_ call takes only the argument and returns a send status, so there is
                // no server reply to wait for or read.
                long lRetVal = m_Connection.protocol.Event_asnCtiNotifyLineCallInformationChanged(asn4Arg);

                // There is no separate ERR_ASN1 branch here, because an event has no error reply
                // object. Every code other than ERR_OK is reported as a ROSE-source error.
                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:
                        return true;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Registers current connection as an 'activity source'.
        /// </summary>
        /// <param name="strSourceID">The ID of the registering activity source.</param>      
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>
        /// <returns>True if successful, otherwise false.</returns>
        internal bool RegisterAsActivitySource(string strSourceID, out ErrorInfo error4User)
        {
            // Registers this connection as an activity source with the given ID, as a
            // request-reply call under the lock.
            lock (_syncroot)
            {

                error4User = null;

                AsnActivitySourceRegisterArgument asn4Arg = new AsnActivitySourceRegisterArgument();
                AsnActivitySourceRegisterResult asn4Result = new AsnActivitySourceRegisterResult();
                AsnRequestError asn4Error = new AsnRequestError();

                // The activity version is always sent as 0. Callers cannot choose it.
                asn4Arg.iActivityVersion = new Com.Garlabex.Asn1.Runtime.Asn1Integer(0);
                asn4Arg.u8sActivitySourceUID = Common.EnsureAsn1String(strSourceID);
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Invoke_asnActivitySourceRegister {0}", m_Client.ToLogString());

                // The registration result object is not read, so only the return code decides
                // success.
                long lRetVal = m_Connection.protocol.Invoke_asnActivitySourceRegister(asn4Arg, asn4Result, asn4Error, -1);

                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:

                        return true;

                    case E_PROTOCOLERROR.ERR_ASN1:
                        error4User = new ErrorInfo(lRetVal, asn4Error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }

        /// <summary>
        /// Unmarks current connection as an 'activity source'.
        /// </summary>
        /// <param name="strSourceID">The ID of the registering activity source.</param>     
        /// <param name="error4User">Returning value within an error appeared. Connect Error will be returned as ErrorInfo object.</param>
        /// <returns></returns>
        internal bool UnregisterAsActivitySource(string strSourceID, out ErrorInfo error4User)
        {
            // Unregistering is sent as an event rather than a request. Success therefore means
            // only that the message was sent, not that the server confirmed it.
            lock (_syncroot)
            {
                error4User = null;

                AsnActivitySourceUnregisterArgument asn4Arg = new AsnActivitySourceUnregisterArgument();

                asn4Arg.u8sActivitySourceUID = Common.EnsureAsn1String(strSourceID);
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("asn1Call Event_asnActivitySourceUnregister {0}", m_Client.ToLogString());

                // Only the source ID is sent, and no reply object is involved.
                long lRetVal = m_Connection.protocol.Event_asnActivitySourceUnregister(asn4Arg);

                // As with the call-information event, there is no ERR_ASN1 branch. Any code other
                // than ERR_OK becomes a logged ROSE error.
                switch ((E_PROTOCOLERROR)lRetVal)
                {
                    case E_PROTOCOLERROR.ERR_OK:

                        return true;

                    default:
                        error4User = new ErrorInfo(lRetVal, lRetVal, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRetVal), E_ERRORSOURCE.ERRORSOURCE_ROSE);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                }
            }
        }
    }
}
