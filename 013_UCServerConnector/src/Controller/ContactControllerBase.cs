/*
 * Wraps several contact-state requests as calls on the connection's protocol object: absent state
 * get, set and reset, idle state, custom note and large profile image. Each call's protocol result
 * becomes a bool plus an ErrorInfo. Every method follows the same path: build an ASN.1 argument,
 * create empty result and AsnRequestError objects, log the call at debug level, invoke the
 * protocol method, then switch on the returned Int64. In the methods that take an ID, a blank
 * contact ID falls back to _sMyContactId4Client. m_Connection, m_Client and the wait-time constant
 * come from ControllerBase, so every request depends on that inherited state.
 */
namespace UCServerConnector.Controller
{
    #region using
    using System;

    using NLog;
    using Com.Garlabex.Asn1.Runtime;
    using ENetASNLibV4;

    using Jallavik.Shared.Common;
    using ENetCLRLib;
    using UCServerConnector.Model;
    #endregion

    /// <summary>
    /// Three of the methods are virtual, so a subclass can replace the absent-state read and write
    /// and the image request, while reset, idle state and custom note stay fixed.
    /// </summary>
    internal class ContactControllerBase : ControllerBase
    {
        /// <summary>
        /// Static, so one NLog logger, named after this class, is shared by all instances.
        /// </summary>
        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        #region Constructors

        /// <summary>
        /// Passes the client straight to ControllerBase, which supplies the connection and client
        /// object used by every request here.
        /// </summary>
        internal ContactControllerBase(Client client)
            : base(client)
        {
        }

        #endregion

        #region Interface

        /// <summary>
        /// Reads the absent state of one contact. On true, absentState holds a new AbsentState
        /// built from result.absentstate; on false it stays null and error4User describes the
        /// failure.
        /// </summary>
        internal virtual bool GetAbsentState(string contactID, out AbsentState absentState, out ErrorInfo error4User)
        {
            // Out parameters are cleared first so each return path leaves them assigned, and
            // callers see null on failure.
            error4User = null;
            absentState = null;

            // Null, empty or whitespace-only IDs, for example "  ", are replaced, so the request
            // is then made for _sMyContactId4Client.
            if (string.IsNullOrWhiteSpace(contactID))
                contactID = _sMyContactId4Client;

            // Request
            AsnAbsentStateGetUserArgument argument = new AsnAbsentStateGetUserArgument(contactID);

            // Response
            AsnAbsentStateGetUserResult result = new AsnAbsentStateGetUserResult();
            // The protocol call fills these objects; result is read only on success, and error
            // only in the 4096 case.
            AsnRequestError error = new AsnRequestError();

            // The guard skips building m_Client.ToLogString() when debug logging is off.
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAbsentStateGetUser [{0}] {1}", contactID, m_Client.ToLogString());

            // Only the Int64 returned here decides which branch below is taken.
            Int64 lProtocolResult = m_Connection.protocol.Invoke_asnAbsentStateGetUser(argument, result, error, _JOB_WAITTIME_INFINITE);

            switch (lProtocolResult)
            {
                case (Int64)E_PROTOCOLERROR.PROTOERR_SUCCESS:
                    absentState = new AbsentState(result.absentstate);
                    return true;
                // For code 4096 the filled AsnRequestError is handed to ErrorInfo. Every other
                // non-success code falls to default, where the text comes from
                // SnaccROSEBase.GetErrorString instead.
                case 4096L:
                    error4User = new ErrorInfo(lProtocolResult, error, E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    // Here the code is passed twice and the message gets a "ROSE_Error: " prefix,
                    // so a code 5 yields "ROSE_Error: " followed by whatever GetErrorString
                    // returns for 5.
                    error4User = new ErrorInfo(lProtocolResult, lProtocolResult, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lProtocolResult), E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }

        /// <summary>
        /// Writes an absent state. absentState must not be null, since GetAsnObject and sContactId
        /// are read from it without a check, and unlike the ID-taking methods there is no fallback
        /// contact.
        /// </summary>
        internal virtual bool SetAbsentState(AbsentState absentState, out ErrorInfo error4User)
        {
            error4User = null;

            AsnAbsentStateSetUserArgument argument = new AsnAbsentStateSetUserArgument(absentState.GetAsnObject());
            AsnAbsentStateSetUserResult result = new AsnAbsentStateSetUserResult();
            AsnRequestError error = new AsnRequestError();

            // The contact ID is used only for the debug line; the request itself carries whatever
            // GetAsnObject put into the argument.
            string sContactId = absentState.sContactId;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAbsentStateSetUser [{0}] {1}", sContactId, m_Client.ToLogString());

            Int64 lProtocolResult = m_Connection.protocol.Invoke_asnAbsentStateSetUser(
                argument,
                result,
                error,
                _JOB_WAITTIME_INFINITE);

            switch (lProtocolResult)
            {
                case (Int64)E_PROTOCOLERROR.PROTOERR_SUCCESS:
                    {
                        // Success returns true alone; the result object is never read.
                        return true;
                    }
                case 4096L:
                    {
                        error4User = new ErrorInfo(lProtocolResult, error, E_ERRORSOURCE.Backend);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
                default:
                    {
                        error4User = new ErrorInfo(lProtocolResult, lProtocolResult, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lProtocolResult), E_ERRORSOURCE.Backend);
                        m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                        return false;
                    }
            }
        }

        /// <summary>
        /// Resets the absent state of one contact and, like the other methods, reports failure
        /// through error4User with false.
        /// </summary>
        internal bool ResetAbsentState(string contactID, out ErrorInfo error4User)
        {
            // Blank IDs fall back before the argument is built, so the reset then targets
            // _sMyContactId4Client.
            if (string.IsNullOrWhiteSpace(contactID))
                contactID = _sMyContactId4Client;

            error4User = null;

            // Request
            AsnAbsentStateResetArgument argument = new AsnAbsentStateResetArgument(contactID);

            // Response
            AsnAbsentStateResetResult result = new AsnAbsentStateResetResult();
            AsnRequestError error = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAbsentStateReset [{0}] {1}", contactID, m_Client.ToLogString());

            Int64 lProtocolResult = m_Connection.protocol.Invoke_asnAbsentStateReset(argument, result, error, _JOB_WAITTIME_INFINITE);

            switch (lProtocolResult)
            {
                case (Int64)E_PROTOCOLERROR.PROTOERR_SUCCESS:
                    return true;
                case 4096L:
                    error4User = new ErrorInfo(lProtocolResult, error, E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    error4User = new ErrorInfo(lProtocolResult, lProtocolResult, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lProtocolResult), E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }

        /// <summary>
        /// Sends lIdleState cast to Int64 together with the contact ID, so the argument receives
        /// the enum's numeric value.
        /// </summary>
        internal bool SetIdleState(string contactID, E_CONTACT_STATE_PRIMARY lIdleState, out ErrorInfo error4User)
        {
            if (string.IsNullOrWhiteSpace(contactID))
                contactID = _sMyContactId4Client;

            // Request
            AsnSetClientIdleStateArgument argument = new AsnSetClientIdleStateArgument(contactID, (Int64)lIdleState);

            // Response

            AsnSetClientIdleStateResult result = new AsnSetClientIdleStateResult();
            // error4User is set only after these objects exist, which still comes before every
            // return.
            AsnRequestError error = new AsnRequestError();

            error4User = null;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnSetClientIdleState [{0}] {1}", contactID, m_Client.ToLogString());

            Int64 lProtocolResult = m_Connection.protocol.Invoke_asnSetClientIdleState(argument, result, error, _JOB_WAITTIME_INFINITE);

            switch (lProtocolResult)
            {
                case (Int64)E_PROTOCOLERROR.PROTOERR_SUCCESS:
                    return true;
                case 4096L:
                    error4User = new ErrorInfo(lProtocolResult, error, E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    error4User = new ErrorInfo(lProtocolResult, lProtocolResult, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lProtocolResult), E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }

        /// <summary>
        /// Writes a custom note. customNote must not be null, as its fields are read directly and
        /// no fallback contact is applied.
        /// </summary>
        internal bool SetCustomNote(CustomNote customNote, out ErrorInfo error4User)
        {
            // Kept only for the debug message.
            string sContactID = customNote.sContactID;
            error4User = null;

            // Request
            AsnCustomNoteSetArgument argument = new AsnCustomNoteSetArgument(customNote.GetAsnObject());

            // Response
            AsnCustomNoteSetResult result = new AsnCustomNoteSetResult();
            AsnRequestError error = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnCustomNoteSet [{0}] {1}", sContactID, m_Client.ToLogString());

            Int64 lProtocolResult = m_Connection.protocol.Invoke_asnCustomNoteSet(argument, result, error, _JOB_WAITTIME_INFINITE);

            switch (lProtocolResult)
            {
                case (Int64)E_PROTOCOLERROR.PROTOERR_SUCCESS:
                    return true;
                case 4096L:
                    error4User = new ErrorInfo(lProtocolResult, error, E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    error4User = new ErrorInfo(lProtocolResult, lProtocolResult, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lProtocolResult), E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }

        /// <summary>
        /// Fetches a contact's large profile image, passing a known hash along with the contact ID.
        /// On success, userProfileLargeImage is built from the ID and the whole result.
        /// </summary>
        internal virtual bool RequestLargeProfileImage(string contactID, string hashValue, out UserProfileLargeImage userProfileLargeImage, out ErrorInfo error4User)
        {
            error4User = null;
            userProfileLargeImage = null;

            if (string.IsNullOrWhiteSpace(contactID))
                contactID = _sMyContactId4Client;

            // Null or whitespace hashes become string.Empty, so "  " is sent as "" and never as
            // null.
            if (string.IsNullOrWhiteSpace(hashValue))
                hashValue = string.Empty;

            // Request
            AsnRequestLargeProfileImageArgument argument = new AsnRequestLargeProfileImageArgument();

            // Both strings pass through Common.EnsureAsn1String before being assigned to the ASN.1
            // fields.
            argument.u8sContactID = Common.EnsureAsn1String(contactID);
            argument.u8sKnownHash = Common.EnsureAsn1String(hashValue);

            // Response
            AsnRequestLargeProfileImageResult result = new AsnRequestLargeProfileImageResult();
            AsnRequestError error = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnRequestLargeProfileImage [{0}] [Hash={1}] {2}", contactID, hashValue, m_Client.ToLogString());

            Int64 lProtocolResult = m_Connection.protocol.Invoke_asnRequestLargeProfileImage(argument, result, error, _JOB_WAITTIME_INFINITE);

            switch (lProtocolResult)
            {
                case (Int64)E_PROTOCOLERROR.PROTOERR_SUCCESS:
                    // Built with the possibly replaced contactID, so a blank input yields an image
                    // tagged with _sMyContactId4Client.
                    userProfileLargeImage = new UserProfileLargeImage(contactID, result);

                    // Logs lResult and sHashValue as the new UserProfileLargeImage exposes them
                    // after construction.
                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("RequestLargeProfileImage succeeded [Result={0}] [Hash={1}] {2}", userProfileLargeImage.lResult, userProfileLargeImage.sHashValue, m_Client.ToLogString());

                    return true;
                case 4096L:
                    error4User = new ErrorInfo(lProtocolResult, error, E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    error4User = new ErrorInfo(lProtocolResult, lProtocolResult, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lProtocolResult), E_ERRORSOURCE.Backend);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;

            }
        }

        #endregion
    }
}
