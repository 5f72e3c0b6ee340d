/*
 * Wraps the conversation requests of one client's connection and passes the conversation events
 * the server pushes on to subscribers of ConversationEvent. The constructor hooks two protocol
 * events and CleanUp unhooks them before the base cleanup runs. Every outgoing call builds an
 * ASN.1 argument, invokes the protocol and hands the returned code to CheckResult, which turns it
 * into a bool plus an ErrorInfo and logs any failure. Creating, entering, marking as read and
 * plain status sends all go through the SendConversationStatus overload that takes a
 * ConversationStatusInformation. The unread message count is kept between calls and is dropped
 * whenever the server pushes a message or a status event.
 */
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;
using NLog;
using System;
using System.Collections.Generic;
using System.Linq;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// Chat conversations of a client: creating, entering and leaving them, sending messages and
    /// status events, reading the conversation log and the unread messages. Messages and status
    /// events the server sends are raised as ConversationEvent.
    /// </summary>
    internal class ConversationController : ControllerBase
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        public event ConversationControllerEvent ConversationEvent;

        /// <summary>Unread count of the last query; asked again only when forced or unknown.</summary>
        private long? m_lUnreadMessageCount;

        /// <summary>
        /// The handlers stay attached to the connection's protocol until CleanUp detaches them;
        /// until then the protocol keeps this controller reachable and keeps calling it.
        /// </summary>
        internal ConversationController(Client client)
            : base(client)
        {
            m_Connection.protocol.ConversationMessage += protocol_ConversationMessage;
            m_Connection.protocol.ConversationStatus += protocol_ConversationStatus;
        }

        protected internal override void CleanUp()
        {
            m_Connection.protocol.ConversationMessage -= protocol_ConversationMessage;
            m_Connection.protocol.ConversationStatus -= protocol_ConversationStatus;
            base.CleanUp();
        }

        private void protocol_ConversationMessage(object sender, AsnConversationMessage argument)
        {
            // An incoming message can change the unread count, so the stored value is dropped and
            // the next GetUnreadMessageCount asks the server again.
            m_lUnreadMessageCount = null;
            // With no subscriber the event is simply not raised; a message event always carries
            // empty OptionalParameters.
            ConversationEvent?.Invoke(this, new ConversationEventArgs(new ConversationMessageInformation(argument), new OptionalParameters()));
        }

        private void protocol_ConversationStatus(object sender, AsnConversationStatusArgument argument)
        {
            m_lUnreadMessageCount = null;
            // A missing list or missing elements give an empty list, so subscribers receive a list
            // and never null.
            List<ConversationStatusInformation> statusInfos = argument.statusList == null || argument.statusList.elements == null
                ? new List<ConversationStatusInformation>()
                : argument.statusList.elements.Select(s => new ConversationStatusInformation(s)).ToList();
            // Unlike message events, status events carry the optional parameters that came with
            // the server's argument.
            ConversationEvent?.Invoke(this, new ConversationEventArgs(statusInfos, new OptionalParameters(argument.optionalParams)));
        }

        #region Status

        internal bool SendConversationStatus(ConversationStatusInformation statusInfo, out ErrorInfo error4User)
        {
            // The one status is sent as a list of one element.
            AsnConversationStatusArgument argument = new AsnConversationStatusArgument(new AsnConversationStatusList(new[] { statusInfo.GetAsnObject() }));
            AsnConversationStatusResult result = new AsnConversationStatusResult();
            AsnRequestError error = new AsnRequestError();

            // The check keeps ToLogString and the formatting from running when debug logging is
            // off.
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnConversationStatus [{0}/{1}] {2}", statusInfo.sConversationID, statusInfo.ConversationStatusEvent, m_Client.ToLogString());

            return CheckResult(m_Connection.protocol.Invoke_asnConversationStatus(argument, result, error, -1), error, out error4User);
        }

        /// <summary>Sends a status event; a null receiver sends it to the whole conversation.</summary>
        internal bool SendConversationStatus(ConversationParty senderParty, ConversationParty receiverParty, string sConversationID,
            E_CONVERSATION_STATUS_EVENT eConversationStatus, out ErrorInfo error4User)
        {
            ConversationStatusInformation statusInfo = new ConversationStatusInformation
            {
                ConversationStatusEvent = eConversationStatus,
                sConversationID = sConversationID,
                senderParty = senderParty
            };
            // With a null receiver nothing is added, so the receiver list stays as
            // ConversationStatusInformation creates it.
            if (receiverParty != null)
                statusInfo.listReceiverParties.Add(receiverParty);
            return SendConversationStatus(statusInfo, out error4User);
        }

        internal bool SendMessageReadStatus(ConversationParty senderParty, string sConversationID, string sMessageID, out ErrorInfo error4User)
        {
            ConversationStatusInformation statusInfo = new ConversationStatusInformation
            {
                ConversationStatusEvent = E_CONVERSATION_STATUS_EVENT.MESSAGEREAD,
                sConversationID = sConversationID,
                senderParty = senderParty
            };
            // The read message is named by its id in sListIDs, as a list of one.
            statusInfo.sListIDs.Add(sMessageID);
            return SendConversationStatus(statusInfo, out error4User);
        }

        /// <summary>Creates a conversation with the receivers; an empty id gets a new one.</summary>
        internal bool CreateConversation(Guid userGuid, ConversationParty senderParty, List<ConversationParty> receiverParties, string sSubject,
            ref string sConversationID, out ErrorInfo error4User)
        {
            // The id is filled in before the request is sent, so the caller gets the new id back
            // through ref even when the send fails.
            if (string.IsNullOrEmpty(sConversationID))
                sConversationID = Guid.NewGuid().ToString();

            ConversationStatusInformation statusInfo = new ConversationStatusInformation
            {
                ConversationStatusEvent = E_CONVERSATION_STATUS_EVENT.CREATE,
                sConversationID = sConversationID,
                senderParty = senderParty,
                listReceiverParties = receiverParties ?? new List<ConversationParty>()
            };
            return SendConversationStatus(statusInfo, out error4User);
        }

        internal bool CreateConversation(Guid userGuid, ConversationParty senderParty, ConversationParty receiverParty, string sSubject,
            ref string sConversationID, out ErrorInfo error4User)
        {
            // The single receiver becomes a list of one, and the shared path builds the CREATE
            // event.
            return CreateConversation(userGuid, senderParty, new List<ConversationParty> { receiverParty }, sSubject, ref sConversationID, out error4User);
        }

        /// <summary>Enters an existing conversation again, with the parties it had.</summary>
        internal bool ContinueConversation(ConversationParty senderParty, List<ConversationParty> parties, string sSubject, string sConversationID,
            out ErrorInfo error4User)
        {
            ConversationStatusInformation statusInfo = new ConversationStatusInformation
            {
                ConversationStatusEvent = E_CONVERSATION_STATUS_EVENT.ENTER,
                sConversationID = sConversationID,
                senderParty = senderParty,
                listReceiverParties = parties ?? new List<ConversationParty>()
            };
            return SendConversationStatus(statusInfo, out error4User);
        }

        #endregion

        #region Messages

        internal bool SendConversationMessage(ConversationMessageInformation messageInfo, out ErrorInfo error4User)
        {
            AsnConversationMessageResult result = new AsnConversationMessageResult();
            AsnRequestError error = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnConversationMessage [{0}/{1}] {2}", messageInfo.sConversationID, messageInfo.sMessageID, m_Client.ToLogString());

            // The message is converted by GetAsnObject; only the protocol code and the error
            // decide the outcome.
            return CheckResult(m_Connection.protocol.Invoke_asnConversationMessage(messageInfo.GetAsnObject(), result, error, -1), error, out error4User);
        }

        internal bool SendConversationMessage(ConversationParty senderParty, string sConversationID, string sMessageID, string sMessageBody,
            out ErrorInfo error4User)
        {
            return SendConversationMessage(new ConversationMessageInformation
            {
                sConversationID = sConversationID,
                sMessageID = sMessageID,
                senderParty = senderParty,
                sMessageBody = sMessageBody
            }, out error4User);
        }

        #endregion

        #region Log and unread messages

        internal bool GetLog(ConversationLogFilter filter, bool bOverviewOnly, ref List<ConversationLog> conversationLogs, out ErrorInfo error4User)
        {
            AsnConversationGetLogArgument argument = new AsnConversationGetLogArgument(filter.GetAsnObject(), bOverviewOnly);
            AsnConversationGetLogResult result = new AsnConversationGetLogResult();
            AsnRequestError error = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnConversationGetLog {0}", m_Client.ToLogString());

            // On failure conversationLogs is left exactly as the caller passed it.
            if (!CheckResult(m_Connection.protocol.Invoke_asnConversationGetLog(argument, result, error, -1), error, out error4User))
                return false;

            // The logs are appended, not substituted: a caller list holding 2 logs plus 3 returned
            // from the server ends with 5. A null list is first replaced by a new one.
            if (conversationLogs == null)
                conversationLogs = new List<ConversationLog>();
            if (result.logList != null && result.logList.elements != null)
                conversationLogs.AddRange(result.logList.elements.Select(l => new ConversationLog(l)));
            return true;
        }

        internal bool GetUnreadIDs(ref List<string> conversationIDs, out ErrorInfo error4User)
        {
            AsnConversationGetUnreadResult result;
            if (!GetUnread(out result, out error4User))
                return false;
            // Unlike GetLog, this replaces the caller's list instead of appending to it; on
            // failure the list is left untouched.
            conversationIDs = Common.Asn1StringListToArray(result.u8slistConversationIDs);
            return true;
        }

        internal long? GetUnreadMessageCount(bool bForceRefresh, out ErrorInfo error4User)
        {
            error4User = null;
            // A forced refresh that fails returns null but keeps the previously stored count, so
            // the next call without force returns that older value again.
            if (bForceRefresh || m_lUnreadMessageCount == null)
            {
                AsnConversationGetUnreadResult result;
                if (!GetUnread(out result, out error4User))
                    return null;
                // A result without an unread count is stored as 0, so the next call without force
                // returns 0 rather than asking the server again.
                m_lUnreadMessageCount = result.iUnreadMessages == null ? 0 : result.iUnreadMessages.mValue;
            }
            return m_lUnreadMessageCount;
        }

        /// <summary>
        /// Shared by GetUnreadIDs and GetUnreadMessageCount; result is created before the call, so
        /// it is not null even when the request fails.
        /// </summary>
        private bool GetUnread(out AsnConversationGetUnreadResult result, out ErrorInfo error4User)
        {
            AsnConversationGetUnreadArgument argument = new AsnConversationGetUnreadArgument();
            result = new AsnConversationGetUnreadResult();
            AsnRequestError error = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnConversationGetUnread {0}", m_Client.ToLogString());

            return CheckResult(m_Connection.protocol.Invoke_asnConversationGetUnread(argument, result, error, -1), error, out error4User);
        }

        #endregion

        /// <summary>
        /// SUCCESS gives true with error4User null. ERROR_PEER_REPORTED builds the ErrorInfo from
        /// the error the server filled in. Every other code gets an ErrorInfo whose text comes from
        /// SnaccROSEBase.GetErrorString, with PROTOCOL as its source.
        /// </summary>
        private bool CheckResult(long lResult, AsnRequestError error, out ErrorInfo error4User)
        {
            error4User = null;
            switch ((E_PROTOCOLERROR)lResult)
            {
                case E_PROTOCOLERROR.SUCCESS:
                    return true;
                case E_PROTOCOLERROR.ERROR_PEER_REPORTED:
                    error4User = new ErrorInfo(lResult, error);
                    break;
                default:
                    error4User = new ErrorInfo(lResult, lResult, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lResult), E_ERRORSOURCE.PROTOCOL);
                    break;
            }
            // Both failure branches end here with error4User set, so every failed request is
            // logged at error level along with the client's log string.
            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
            return false;
        }
    }
}
