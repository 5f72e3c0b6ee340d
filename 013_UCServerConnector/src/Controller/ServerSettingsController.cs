/*
 * Wraps the server-settings requests of the ASN.1 protocol: each method builds an argument, a
 * result and an error object, sends them through m_Connection.protocol and turns the returned long
 * code into a model object or an ErrorInfo. The client, connection and own contact id are not
 * declared in this class and come from ControllerBase, so a controller only works once its base
 * has a live connection. Every method switches on the code in the same way: PROTOCOL_OK is
 * success, PROTOCOL_INITIALISATION_ERROR reads details from the error object, and any other value
 * is reported as a ROSE error. Failure shows as false or null, with the cause in error4User.
 */
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;
using NLog;
using System;
using System.Collections.Generic;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// Controller for methods in ASN.1 file asn_serversettings.asn
    /// </summary>
    internal class ServerSettingsController : ControllerBase
    {
        /// <summary>
        /// One static logger is shared by every controller instance. The IsDebugEnabled checks
        /// below use it so that m_Client.ToLogString() is only built when debug output is on.
        /// </summary>
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Only hands the client to the base constructor; this class keeps no per-instance state of
        /// its own.
        /// </summary>
        internal ServerSettingsController(Client client) : base(client)
        {

        }

        /// <summary>
        /// Holt die Anzahl der vorhandenen Lizenzen für die einzelnen Features
        /// </summary>
        /// <param name="licenseFeatureCount">LicenseFeatureCount</param>
        /// <param name="error4User">ErrorInfo</param>
        /// <returns>false im Fehlerfall</returns>
        internal bool GetLicensedFeatureCount(out LicensedFeatureCount licenseFeatureCount, out ErrorInfo error4User)
        {
            // Both out parameters are set before any call because C# requires it. On every failure
            // path licenseFeatureCount stays null.
            error4User = null;
            licenseFeatureCount = null;
            // The argument is sent empty: this request needs no contact id or other input.
            AsnGetLicensedFeatureCountArgument argument = new AsnGetLicensedFeatureCountArgument();
            AsnGetLicensedFeatureCountResult result = new AsnGetLicensedFeatureCountResult();
            AsnRequestError error = new AsnRequestError();
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetLicensedFeatureCount  {0}", m_Client.ToLogString());
            }
            // The call fills result or error in place and returns a protocol code. Only that code
            // decides which of the two objects is read afterwards.
            long rslt = m_Connection.protocol.Invoke_asnGetLicensedFeatureCount(argument, result, error);

            // Casting the long to E_PROTOCOLERROR lets the switch pick the named cases. A code
            // with no matching enum member still casts and falls through to default.
            switch ((E_PROTOCOLERROR)rslt)
            {
                case E_PROTOCOLERROR.PROTOCOL_INITIALISATION_ERROR:
                    {
                        // This ErrorInfo overload takes the enum and the AsnRequestError as a
                        // whole, unlike the methods further down, which pick errorDetail and
                        // u8sErrorString out of their own error types.
                        error4User = new ErrorInfo((E_PROTOCOLERROR)rslt, error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
                case E_PROTOCOLERROR.PROTOCOL_OK:
                    {
                        // The model object is built from the filled result only on PROTOCOL_OK, so
                        // callers never see a half-filled result.
                        licenseFeatureCount = new LicensedFeatureCount(result);
                        break;
                    }
                default:
                    {
                        // The raw code is passed as both the code and the detail, and the text
                        // comes from SnaccROSEBase.GetErrorString. For example, a code of 5 gives
                        // ErrorInfo(5, 5, "ROSE_Error: " + text for 5, PROT_ERROR_ASN1_DEFAULT).
                        error4User = new ErrorInfo(rslt, rslt, String.Concat("ROSE_Error: ", SnaccROSEBase.GetErrorString(rslt)),
                            E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
            } // END switch ((E_PROTOCOLERROR) rslt)
            // Reached only from the PROTOCOL_OK case, since the other two cases return early.
            return true;
        } // END internal bool GetLicensedFeatureCount

        /// <summary>
        /// asnGetSettingsGlobalDynamicRights
        /// Get the globally defined dynamic Rights for a user.
        /// </summary>
        /// <param name="userDynamicRights"></param>
        /// <param name="error4User"></param>
        /// <returns></returns>
        internal bool GetSettingsGlobalDynamicRights(out UserDynamicRights userDynamicRights, out ErrorInfo error4User)
        {
            // userDynamicRights starts as null and stays null unless the server reports success
            // and iResult is 0, so a true return can still come with null rights.
            error4User = null;
            userDynamicRights = null;
            AsnGetSettingsGlobalDynamicRightsArgument argument = new AsnGetSettingsGlobalDynamicRightsArgument();
            AsnGetSettingsGlobalDynamicRightsResult result = new AsnGetSettingsGlobalDynamicRightsResult();
            AsnGetSettingsGlobalDynamicRightsError error = new AsnGetSettingsGlobalDynamicRightsError();
            // The contact id goes through Common.EnsureAsn1String before the request. Unlike the
            // two list methods below, this method sends it without first checking it for null or
            // blanks.
            argument.u8sContactID = Common.EnsureAsn1String(_sMyContactId4Client);
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetSettingsGlobalDynamicRights  {0}", m_Client.ToLogString());
            }
            // The call has no try/catch, so any exception it throws goes straight to the caller
            // instead of becoming an ErrorInfo.
            long rslt = m_Connection.protocol.Invoke_asnGetSettingsGlobalDynamicRights(argument, result, error);

            switch ((E_PROTOCOLERROR)rslt)
            {
                case E_PROTOCOLERROR.PROTOCOL_INITIALISATION_ERROR:
                    {
                        // This error type carries its own errorDetail and u8sErrorString, so their
                        // mValue fields are copied into ErrorInfo instead of passing the whole
                        // error object.
                        error4User = new ErrorInfo(rslt, error.errorDetail.mValue, error.u8sErrorString.mValue,
                            E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
                case E_PROTOCOLERROR.PROTOCOL_OK:
                    {
                        // iResult is a second status inside a successful reply. Any value other
                        // than 0 leaves userDynamicRights null, while the method still returns
                        // true and error4User stays null.
                        if (result.iResult.mValue == 0)
                        {
                            userDynamicRights = new UserDynamicRights(result.globalDynamicRights);
                        }
                        break;
                    }
                default:
                    {
                        error4User = new ErrorInfo(rslt, rslt, String.Concat("ROSE_Error: ", SnaccROSEBase.GetErrorString(rslt)),
                            E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
            } // END switch ((E_PROTOCOLERROR) rslt)
            return true;
        } // END internal bool GetSettingsGlobalDynamicRights

        /// <summary>
        /// asnGetSettingsDynamicGroupRights
        /// Get the dynamic rights for a user, that is, the group which is active for the user.
        /// In the normal case, only one list is returned, because a dynamic group is
        /// always in the context of a organizational group.
        /// </summary>
        /// <param name="userDynamicRights"></param>
        /// <param name="error4User"></param>
        /// <returns></returns>
        internal bool GetSettingsDynamicGroupRights(out List<UserDynamicRights> userDynamicRights, out ErrorInfo error4User)
        {
            // The list is created up front, so callers get an empty list, never null, on every
            // path, including the early return and the catch block.
            error4User = null;
            userDynamicRights = new List<UserDynamicRights>();
            try
            {
                // A null, empty or blank contact id stops here before anything is sent. The method
                // returns false with error4User still null, so callers must not assume that false
                // always carries an ErrorInfo.
                if (string.IsNullOrWhiteSpace(_sMyContactId4Client))
                {
                    m_Log.Error("Inputparamater _sMyContactId4Client is null");
                    return false;
                }

                AsnGetSettingsDynamicGroupRightsArgument argument = new AsnGetSettingsDynamicGroupRightsArgument();
                argument.u8sContactID = Common.EnsureAsn1String(_sMyContactId4Client);
                AsnGetSettingsDynamicGroupRightsResult result = new AsnGetSettingsDynamicGroupRightsResult();
                AsnGetSettingsDynamicGroupRightsError error = new AsnGetSettingsDynamicGroupRightsError();
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("asn1Call Invoke_asnGetSettingsDynamicGroupRights  {0}", m_Client.ToLogString());
                }
                // Unlike the methods without a try block, any exception from here on is caught
                // below and turned into an ErrorInfo.
                long rslt = m_Connection.protocol.Invoke_asnGetSettingsDynamicGroupRights(argument, result, error);

                switch ((E_PROTOCOLERROR)rslt)
                {
                    case E_PROTOCOLERROR.PROTOCOL_INITIALISATION_ERROR:
                        {
                            error4User = new ErrorInfo(rslt, error.errorDetail.mValue, error.u8sErrorString.mValue,
                                E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            return false;
                        }
                    case E_PROTOCOLERROR.PROTOCOL_OK:
                        {
                            // All three conditions must hold before the loop. A non-zero iResult,
                            // a missing sequence or a null elements collection all leave the list
                            // empty and still return true.
                            if (result.iResult.mValue == 0 && result.seqDynamicRightsList != null && result.seqDynamicRightsList.elements != null)
                            {
                                // Each ASN.1 entry becomes one UserDynamicRights, in the order the
                                // server sent them. Duplicates are not filtered.
                                foreach (AsnUserDynamicRights asUserDynamicRights in result.seqDynamicRightsList.elements)
                                {
                                    userDynamicRights.Add(new UserDynamicRights(asUserDynamicRights));
                                }
                            }
                            break;
                        }
                    default:
                        {
                            error4User = new ErrorInfo(rslt, rslt, String.Concat("ROSE_Error: ", SnaccROSEBase.GetErrorString(rslt)),
                                E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            return false;
                        }
                } // END switch ((E_PROTOCOLERROR) rslt)
                return true;
            }
            catch (Exception ex)
            {
                // The message and stack trace are logged here because the ErrorInfo below carries
                // only a fixed text and -1 codes.
                m_Log.Error("Following error occurred in ServerSettingsControlle.GetSettingsDynamicGroupRights: {0} at {1}", ex.Message, ex.StackTrace);
                // Uses -1 for both code and detail and the UCSERVERCONNECTOR source, which keeps
                // local exceptions apart from the protocol errors built in the switch.
                error4User = new ErrorInfo(-1, -1, "Error occurred in ServerSettingsControlle.GetSettingsDynamicGroupRights", E_ERRORSOURCE.PROT_ERROR_UCSERVERCONNECTOR);
                return false;
            }
        } // END internal bool GetSettingsDynamicGroupRights

        /// <summary>
        /// GetSettingsDynamicRights
        /// Get all other dynamic rights for a user.
        /// This includes the permanent rights and all other temporary rights that were
        /// application dependent.
        /// </summary>
        /// <param name="userDynamicRights"></param>
        /// <param name="error4User"></param>
        /// <returns></returns>
        internal bool GetSettingsDynamicRights(out List<UserDynamicRights> userDynamicRights, out ErrorInfo error4User)
        {
            // As in GetSettingsDynamicGroupRights, the list is never null for the caller; failures
            // and empty replies both leave it empty.
            error4User = null;
            userDynamicRights = new List<UserDynamicRights>();
            try
            {
                // A blank contact id returns false without sending anything and without setting
                // error4User.
                if (string.IsNullOrWhiteSpace(_sMyContactId4Client))
                {
                    m_Log.Error("Inputparameter _sMyContactId4Client is null");
                    return false;
                }

                AsnGetSettingsDynamicRightsArgument argument = new AsnGetSettingsDynamicRightsArgument();
                argument.u8sContactID = Common.EnsureAsn1String(_sMyContactId4Client);
                AsnGetSettingsDynamicRightsResult result = new AsnGetSettingsDynamicRightsResult();
                // The error object is passed to Invoke_asnGetSettingsDynamicRights as it stands,
                // and its errorDetail and u8sErrorString are read in the initialisation-error case
                // below.
                AsnGetSettingsDynamicGroupRightsError error = new AsnGetSettingsDynamicGroupRightsError();
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("asn1Call Invoke_asnGetSettingsDynamicRights  {0}", m_Client.ToLogString());
                }
                long rslt = m_Connection.protocol.Invoke_asnGetSettingsDynamicRights(argument, result, error);

                switch ((E_PROTOCOLERROR)rslt)
                {
                    case E_PROTOCOLERROR.PROTOCOL_INITIALISATION_ERROR:
                        {
                            error4User = new ErrorInfo(rslt, error.errorDetail.mValue, error.u8sErrorString.mValue,
                                E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            return false;
                        }
                    case E_PROTOCOLERROR.PROTOCOL_OK:
                        {
                            // Same checks as in GetSettingsDynamicGroupRights: only iResult 0 with
                            // a non-null sequence and elements fills the list.
                            if (result.iResult.mValue == 0 && result.seqDynamicRightsList != null && result.seqDynamicRightsList.elements != null)
                            {
                                foreach (AsnUserDynamicRights asUserDynamicRights in result.seqDynamicRightsList.elements)
                                {
                                    userDynamicRights.Add(new UserDynamicRights(asUserDynamicRights));
                                }
                            }
                            break;
                        }
                    default:
                        {
                            error4User = new ErrorInfo(rslt, rslt, String.Concat("ROSE_Error: ", SnaccROSEBase.GetErrorString(rslt)),
                                E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            return false;
                        }
                } // END switch ((E_PROTOCOLERROR) rslt)
                return true;
            }
            catch (Exception ex)
            {
                // Logs the exception detail, since the ErrorInfo that follows holds only a fixed
                // message.
                m_Log.Error("Following error occurred in ServerSettingsController.GetSettingsDynamicRights: {0} at {1}", ex.Message, ex.StackTrace);
                error4User = new ErrorInfo(-1, -1, "Error occurred in ServerSettingsController.GetSettingsDynamicRights", E_ERRORSOURCE.PROT_ERROR_UCSERVERCONNECTOR);
                return false;
            }
        } // END internal bool GetSettingsDynamicRights

        /// <summary>
        /// asnGetMetaSettings
        /// Get the settings of the meta directory.
        /// </summary>
        /// <returns>null on error</returns>
        internal MetaDirectorySettings GetMetaSettings(bool bEncryptPassword, out ErrorInfo error4User)
        {
            // Returns the settings object directly instead of a bool; null signals failure, and
            // error4User is set on both protocol failure paths.
            error4User = null;
            AsnGetMetaSettingsArgument argument = new AsnGetMetaSettingsArgument();
            // The flag is inverted for the wire: bEncryptPassword true sends 0 and false sends 1
            // in eSendPlainPassword.
            argument.eSendPlainPassword = new AsnMetaDirectoryPasswordEncryption(bEncryptPassword ? 0 : 1);
            AsnGetMetaSettingsResult result = new AsnGetMetaSettingsResult();
            AsnRequestError error = new AsnRequestError();
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetMetaSettings  {0}", m_Client.ToLogString());
            }
            long rslt = m_Connection.protocol.Invoke_asnGetMetaSettings(argument, result, error);
            // Left unassigned here; the compiler accepts the return below because every switch
            // path either assigns it or returns.
            MetaDirectorySettings metaDirectorySettings;

            switch ((E_PROTOCOLERROR)rslt)
            {
                case E_PROTOCOLERROR.PROTOCOL_INITIALISATION_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)rslt, error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;
                    }
                case E_PROTOCOLERROR.PROTOCOL_OK: // alles OK, es gibt ein gültiges Ergebnis
                    {
                        // Built from result.metasettings only on PROTOCOL_OK. The method does no
                        // further checks on that value.
                        metaDirectorySettings = new MetaDirectorySettings(result.metasettings);
                        break;
                    }
                default:
                    {
                        error4User = new ErrorInfo(rslt, rslt, String.Concat("ROSE_Error: ", SnaccROSEBase.GetErrorString(rslt)),
                            E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;
                    }
            } // END switch ((E_PROTOCOLERROR) rslt)
            // Only the PROTOCOL_OK path gets here, with metaDirectorySettings assigned.
            return metaDirectorySettings;
        }

        /// <summary>
        /// asnGetMetaPhonebookSettings
        ///
        /// In this request a client can ask for the phonebook settings of the meta directory.
        /// This is useful if a client wants to find out the current settings.
        /// </summary>
        /// <returns>null on error</returns>
        internal MetaDirectorySettings GetMetaPhonebookSettings(bool bEncryptPassword, out ErrorInfo error4User)
        {
            // Shares its argument, result and model types with GetMetaSettings; only the invoked
            // operation differs, so both return a MetaDirectorySettings built from metasettings.
            error4User = null;
            AsnGetMetaSettingsArgument argument = new AsnGetMetaSettingsArgument();
            // Same inversion as in GetMetaSettings: true sends 0, false sends 1.
            argument.eSendPlainPassword = new AsnMetaDirectoryPasswordEncryption(bEncryptPassword ? 0 : 1);
            AsnGetMetaSettingsResult result = new AsnGetMetaSettingsResult();
            AsnRequestError error = new AsnRequestError();
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetMetaPhoneBooksSettings {0}", m_Client.ToLogString());
            }
            // Calls Invoke_asnGetMetaPhoneBooksSettings instead of Invoke_asnGetMetaSettings; the
            // rest of the flow is identical.
            long rslt = m_Connection.protocol.Invoke_asnGetMetaPhoneBooksSettings(argument, result, error);
            MetaDirectorySettings metaDirectorySettings;

            switch ((E_PROTOCOLERROR)rslt)
            {
                case E_PROTOCOLERROR.PROTOCOL_INITIALISATION_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)rslt, error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;
                    }
                case E_PROTOCOLERROR.PROTOCOL_OK: // alles OK, es gibt ein gültiges Ergebnis
                    {
                        metaDirectorySettings = new MetaDirectorySettings(result.metasettings);
                        break;
                    }
                default:
                    {
                        error4User = new ErrorInfo(rslt, rslt, String.Concat("ROSE_Error: ", SnaccROSEBase.GetErrorString(rslt)),
                            E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return null;
                    }
            } // END switch ((E_PROTOCOLERROR) rslt)
            // Null is returned only from the two failure cases; a PROTOCOL_OK reply always gives a
            // new object.
            return metaDirectorySettings;
        }

        /// <summary>
        /// asnAppsRegisterPush
        /// 
        /// Register a device for push notifications.
        /// 
        /// This activity is done to register a device which allows the server side to send
        /// information to it. The information is a push notification and can contain a simple
        /// badge counter but also specially well structured text or also texts which can be shown
        /// to the the user.
        /// </summary>
        /// <param name="registerPushArgument"></param>
        /// <param name="error4User"></param>
        /// <returns></returns>
        internal bool AppsRegisterPush(AppsRegisterPushArgument registerPushArgument, out ErrorInfo error4User)
        {
            // Success is reported only through the bool. Nothing from the result object is handed
            // back to the caller.
            error4User = null;
            // The model argument converts itself into the ASN.1 argument, so a null
            // registerPushArgument throws here, and with no try block the exception reaches the
            // caller.
            AsnAppsRegisterPushArgument argument = registerPushArgument.GetAsnObject();
            AsnAppsRegisterPushResult result = new AsnAppsRegisterPushResult();
            AsnRequestError error = new AsnRequestError();
            if (m_Log.IsDebugEnabled)
            {
                // lRegisterType is logged so that debug output shows which kind of registration
                // was requested.
                m_Log.Debug("asn1Call Invoke_asnAppsRegisterPush [RegisterType={0}] {1}", registerPushArgument.lRegisterType, m_Client.ToLogString());
            }
            long rslt = m_Connection.protocol.Invoke_asnAppsRegisterPush(argument, result, error);

            switch ((E_PROTOCOLERROR)rslt)
            {
                case E_PROTOCOLERROR.PROTOCOL_INITIALISATION_ERROR:
                    {
                        error4User = new ErrorInfo((E_PROTOCOLERROR)rslt, error);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
                case E_PROTOCOLERROR.PROTOCOL_OK:
                    {
                        // Nothing is read from the result; reaching PROTOCOL_OK is the whole
                        // success condition.
                        break;
                    }
                default:
                    {
                        // As in the other methods, an unknown code is kept as both code and detail
                        // and described with GetErrorString.
                        error4User = new ErrorInfo(rslt, rslt, String.Concat("ROSE_Error: ", SnaccROSEBase.GetErrorString(rslt)),
                            E_ERRORSOURCE.PROT_ERROR_ASN1_DEFAULT);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
            } // END switch ((E_PROTOCOLERROR) rslt)
            // Reached only after PROTOCOL_OK, with error4User still null.
            return true;
        } // END internal bool AppsRegisterPush
    } // END internal class ServerSettingsController
} // END namespace UCServerConnector.Controller
