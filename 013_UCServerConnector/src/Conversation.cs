using System;
using System.Collections.Generic;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;
using NLog;
using UCServerConnector.Eventing;

namespace UCServerConnector
{
    /// <summary>
    /// Represents a conversation instance.
    /// </summary>
    public class Conversation
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Event triggered whenever a new Conversation event occours
        /// </summary>
        public event ConversationControllerEvent ConversationEvent;

        private User m_User;

        #region --Properties--

        private FilterEvents<ConversationEventType> m_filterevents;

        /// <summary>
        /// Easy interface to filter out unwanted ConversationEvents.
        /// </summary>
        public FilterEvents<ConversationEventType> FilterEvents
        {
            get { return m_filterevents; }
        }

        #endregion

        internal Conversation(User user)
        {
            m_User = user;   
        }

        /// <summary>
        /// The finalizer calls CleanUp, which unsubscribes from the controller.
        /// </summary>
        ~Conversation()
        {
            CleanUp();
        }

        /// <summary>
        /// Call this to activate forwarding of incoming conversation events.
        /// </summary>
        public void GetEvents()
        {
            try
            {
                // The filter is created before the null checks. That way it exists even when
                // subscribing is skipped, and the handler can read it.
                m_filterevents = new FilterEvents<ConversationEventType>();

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

                if (m_User._Client._ConversationController == null)
                {
                    m_Log.Warn("GetEvents - ConversationController is null!");
                    return;    
                }

                // Repeated calls create a new empty filter but keep a single subscription, so each
                // event is delivered once.
                m_User._Client._ConversationController.ConversationEvent -= _ConversationController_ConversationEvent;
                m_User._Client._ConversationController.ConversationEvent += _ConversationController_ConversationEvent;
            } 
            catch (Exception ex)
            {
                var excmessage = string.Format("ControllerException: {0} at {1}", ex.Message, ex.StackTrace);
                m_Log.ErrorException(excmessage, ex);
            }
        }

        internal void CleanUp()
        {
            if (m_User != null && m_User._Client != null && m_User._Client._ConversationController != null)
                m_User._Client._ConversationController.ConversationEvent -= _ConversationController_ConversationEvent;
        }

        void _ConversationController_ConversationEvent(object o, ConversationEventArgs e)
        {
            // Relies on GetEvents having run first; the handler is attached only there, after the
            // filter has been created.
            if (m_filterevents.Contains(e.EventType))
                return;

            // The original sender is passed on, not this instance. Reading the field twice can
            // race with unsubscription between the check and the call.
            if (ConversationEvent != null)
                ConversationEvent(o, e);
        }
            
        #region Direct senders
        /// <summary>
        /// Sends a conversation status event to the partner. Returns true on success, otherwise false.
        /// </summary>
        /// <param name="receiverParty">Party</param>
        /// <param name="conversationId">The conversationid</param>
        /// <param name="eConversationStatus">Enumerates the possible conversation status events</param>
        /// <returns></returns>
        public bool SendStatus(ConversationParty receiverParty,string conversationId , E_CONVERSATION_STATUS_EVENT eConversationStatus)
        {
            // Only the contact id is set; unlike SendMessage, no display name is added to the
            // sender.
            var senderParty = new ConversationParty(m_User.sContactId);
            ErrorInfo err;
            var response = m_User._Client._ConversationController.SendConversationStatus(senderParty, receiverParty, conversationId,
                eConversationStatus, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Sends a conversation status event to the server.
        /// </summary>
        /// <param name="statusInfo">Status information</param>
        /// <returns></returns>
        public bool SendStatus(ConversationStatusInformation statusInfo)
        {
            if (statusInfo == null)
                throw new ArgumentNullException("statusInfo");

            ErrorInfo err;
            var response = m_User._Client._ConversationController.SendConversationStatus(statusInfo, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Sends a chat message to the conversation partner. Returns true on success, otherwise false.
        /// </summary>
        /// <param name="conversationId">The conversationid</param>
        /// <param name="messageId">The messageid</param>
        /// <param name="messageBody">The conversation message</param>
        public bool SendMessage(string conversationId, string messageId, string messageBody)
        {
            // Assumes GetMyContact returns a contact; a null result would throw before the request
            // is sent.
            var contact = m_User.GetMyContact();
            var party = new ConversationParty(contact.sContactId);
            if (contact.remoteContact != null)
            {
                party.sDisplayName = contact.remoteContact.sDisplayName;
            }

            ErrorInfo err;
            var response = m_User._Client._ConversationController.SendConversationMessage(party, conversationId, messageId, messageBody, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Sends a conversation message event to the server.
        /// </summary>
        /// <param name="messageInfo">Message information</param>
        /// <returns></returns>
        public bool SendMessage(ConversationMessageInformation messageInfo)
        {
            if (messageInfo == null)
                throw new ArgumentNullException("messageInfo");

            ErrorInfo err;
            var response = m_User._Client._ConversationController.SendConversationMessage(messageInfo, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Sends the message read status.
        /// </summary>
        /// <param name="conversationId">The conversation id.</param>
        /// <param name="messageId">The message id.</param>
        public bool SendMessageReadStatus(string conversationId, string messageId)
        {
            var party = new ConversationParty(m_User.sContactId);

            ErrorInfo err;
            var response = m_User._Client._ConversationController.SendMessageReadStatus(party, conversationId, messageId, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }
            
        #endregion

        #region Conversation States
        /// <summary>
        /// Enter a new conversation or resume one.
        /// </summary>
        /// <param name="conversationId">The conversationid</param>
        /// <returns>true on success, otherwise false.</returns>
        public bool Enter(string conversationId)
        {
            // A null receiver sends the status to the conversation as a whole instead of to one
            // party.
            return SendStatus(null,conversationId, E_CONVERSATION_STATUS_EVENT.ENTER);
        }


        /// <summary>
        /// Leaves a conversation.
        /// </summary>
        /// <param name="conversationId">The conversationid</param>
        /// <returns>true on success, otherwise false.</returns>
        public bool Leave(string conversationId)
        {
            return SendStatus(null, conversationId, E_CONVERSATION_STATUS_EVENT.LEAVE);
        }

        /// <summary>
        /// Leaves a conversation.
        /// </summary>
        /// <param name="conversationId">The conversationid</param>
        /// <returns>true on success, otherwise false.</returns>
        public bool LeaveAutomatic(string conversationId)
        {
            return SendStatus(null, conversationId, E_CONVERSATION_STATUS_EVENT.LEAVE_AUTOMATED);
        }

        /// <summary>
        /// Creates a conversation and sends an invitation. Returns true on success, otherwise false.
        /// </summary>
        /// <param name="receiverParty">The receiver party</param>
        /// <param name="conversationId">The new conversationid</param>
        /// <returns></returns>
        public bool Create(ConversationParty receiverParty, ref string conversationId)
        {
            Contact contact = m_User.GetMyContact();
            var senderParty = new ConversationParty(contact.sContactId);
            senderParty.bConversationAdmin = true;
            if (contact.remoteContact != null)
            {
                senderParty.sDisplayName = contact.remoteContact.sDisplayName;
            }

            ErrorInfo err;
            // An empty string is passed for the extra argument. The conversation id is passed by
            // ref so the controller can supply it.
            var response = m_User._Client._ConversationController.CreateConversation(m_User.Id,senderParty, receiverParty, "", ref conversationId, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }
            
        /// <summary>
        /// Call this method to continue a conversation identified by its conversation id. 
        /// </summary>
        /// <param name="conversationId">The conversation ID to continue</param>
        /// <returns>Returns a <see cref="bool"/> when successfully continued the conversation or not.</returns>
        public bool Continue(string conversationId)
        {
            ConversationLog conversationLogEntry = GetConversationLogEntry(conversationId);

            // A conversation missing from the log, or a failed log query, falls back to Enter. A
            // log query error is therefore replaced by the result of Enter.
            if (conversationLogEntry == null)
            {
                // Conversation does not exist on the server, 
                // so enter as we are starting a new conversation
                return Enter(conversationId);
            }

            var senderParty = new ConversationParty(m_User.sContactId);
            ErrorInfo err;
            var response = m_User._Client._ConversationController.ContinueConversation(senderParty,
                conversationLogEntry.listAllConversationParties, "", conversationId, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        #endregion

        #region Multiparty
        
        /// <summary>
        /// Creates a conversation and sends an invitation. Returns true on success, otherwise false.
        /// </summary>
        /// <param name="receiverParties">The receiver parties</param>
        /// <param name="conversationId">The new conversationid</param>
        /// <returns></returns>
        public bool Create(List<ConversationParty> receiverParties, ref string conversationId)
        {
            // Unlike the single-receiver Create, the sender is not marked as admin and gets no
            // display name.
            var senderParty = new ConversationParty(m_User.sContactId);

            ErrorInfo err;
            var response = m_User._Client._ConversationController.CreateConversation(m_User.Id, senderParty, receiverParties, "", ref conversationId, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Returns the conversation parties of the given conversation.
        /// </summary>
        public List<ConversationParty> GetConversationParties(string conversationId, bool allParties)
        {
            ConversationLog conversationLogEntry = GetConversationLogEntry(conversationId);
            if (conversationLogEntry == null)
            {
                return null;
            }
            // Returns the log entry's own list, not a copy, so changes made by the caller affect
            // that entry.
            List<ConversationParty> result = allParties ? conversationLogEntry.listAllConversationParties : conversationLogEntry.listLastConversationParties;
            return result;
        }

        #endregion

        #region SMS

        /// <summary>
        /// Sends an SMS message to an external user.
        /// </summary>
        /// <param name="receiverPhoneNumber">Phonenumber of the external user</param>
        /// <param name="message">Content of the SMS message</param>
        /// <returns></returns>
        public bool SendSmsMessage(string receiverPhoneNumber, string message)
        {

            // Starts empty so CreateConversation supplies the new id through the ref parameter.
            string cid = "";

            Contact contact = m_User.GetMyContact();
            ConversationParty party = new ConversationParty(contact.sContactId);
            party.bConversationAdmin = true;
            ConversationParty externalParty = new ConversationParty("");
            externalParty.sAddress = receiverPhoneNumber;
            externalParty.eAddressType = E_CONVERSATION_ADDRESSTYPE.SMS;

            ErrorInfo err;
            if(m_User._Client._ConversationController.CreateConversation(m_User.Id,party, externalParty, "", ref cid, out err))
            {
                // LastError is overwritten even on success, with whatever error object the create
                // call produced.
                m_User.LastError = err;
                string mid = Guid.NewGuid().ToString();

                var success = m_User._Client._ConversationController.SendConversationMessage(party, cid, mid, message, out err);

                // The conversation is left right after sending, whether or not the send worked.
                // The result of leaving is ignored and does not change the return value.
                SendStatus(null,cid, E_CONVERSATION_STATUS_EVENT.LEAVE);

                m_User.LastError = err;
                return success;

            }
            m_User.LastError = err;
            return false;


            
        }
            
        #endregion

        #region Conversation Logs

        /// <summary>
        /// Requests log entries and sets all given entries to read. 
        /// If no error occurs, a list of conversation log entries is returned.
        /// </summary>
        /// <param name="conversationID">Optional conversation id filter</param>
        /// <param name="datefrom"></param>
        /// <param name="dateto"></param>
        /// <returns></returns>
        public List<ConversationLog> GetLog(string conversationID, DateTime? datefrom, DateTime? dateto)
        {
            var conversationLogQuery = new ConversationLogFilter();
            // A missing start date means all history, and a missing end date means now in UTC.
            // Passing neither returns every conversation.
            datefrom = datefrom ?? DateTime.MinValue;
            dateto = dateto ?? DateTime.UtcNow;

            conversationLogQuery.boAppendAnyUnreadMessage = false;

            // Only a non-null id filters the query. An empty string is still added as a filter id.
            if (conversationID != null)
            {
                conversationLogQuery.listsConversationIDs = new List<string>
                {
                    conversationID
                };

                conversationLogQuery.boAppendAnyUnreadMessage = false;
            }

            conversationLogQuery.dateUTCTimeStart = datefrom.Value;
            conversationLogQuery.dateUTCTimeEnd = dateto.Value;
            conversationLogQuery.sFilter = "";
            conversationLogQuery.boOnlyUnread = false;
            conversationLogQuery.boAppendOnlineConversationsMatchingConversationIDs = true;

            List<ConversationLog> newconversationLogs = new List<ConversationLog>();
            // Returns null on failure, where the filter-only overload returns an empty list.
            // Callers must handle both forms.
            if (GetLog(conversationLogQuery, false, ref newconversationLogs))
            {
                return newconversationLogs;
            }
            return null;
        }

        /// <summary>
        /// Returns true on success otherwise false. A populated list of log objects on success.
        /// </summary>
        public bool GetLog(ConversationLogFilter conversationLogQuery, bool bOverviewOnly, ref List<ConversationLog> conversationLogs)
        {
            ErrorInfo err;
            var response = m_User._Client._ConversationController.GetLog(conversationLogQuery, bOverviewOnly, ref conversationLogs, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Returns a list of log objects on success otherwise a empty list.
        /// </summary>
        public List<ConversationLog> GetLog(ConversationLogFilter conversationLogQuery, bool bOverviewOnly)
        {
            ErrorInfo err;
            var newconversationLogs = new List<ConversationLog>();
            var response = m_User._Client._ConversationController.GetLog(conversationLogQuery, bOverviewOnly, ref newconversationLogs, out err);
            if (!response)
            {
                m_User.LastError = err;
                newconversationLogs.Clear();
            }
            return newconversationLogs;
        }

        private ConversationLog GetConversationLogEntry(string conversationID)
        {
            var conversationLogQuery = new ConversationLogFilter();
            conversationLogQuery.dateUTCTimeEnd = DateTime.UtcNow;
            // Starts at 1970-01-01 so every stored conversation matches the date range.
            conversationLogQuery.dateUTCTimeStart = new DateTime(1970, 1, 1);
            conversationLogQuery.sFilter = "";
            // Assumes ConversationLogFilter creates listsConversationIDs itself; GetLog above
            // assigns the list explicitly instead.
            conversationLogQuery.listsConversationIDs.Add(conversationID);
            conversationLogQuery.boOnlyUnread = false;
            conversationLogQuery.boAppendOnlineConversationsMatchingConversationIDs = true;
            List<ConversationLog> conversationLogs = new List<ConversationLog>();
            ErrorInfo err;
            if (m_User._Client._ConversationController.GetLog(conversationLogQuery, false, ref conversationLogs, out err))
            {
                // The server may add other online conversations, so only exact id matches are
                // kept, and the first match is returned.
                conversationLogs.RemoveAll(l => l.sConversationID != conversationID);
                if (conversationLogs.Count > 0)
                    return conversationLogs[0];
            }
            // Reached both on query failure and when no match was found; in the second case
            // LastError receives whatever error object the query produced.
            m_User.LastError = err;
            return null;
        }

        /// <summary>
        /// Sends a conversation removal request to the server.
        /// This should be the standard method to remove one.
        /// </summary>
        /// <returns></returns>
        public bool RemoveConversationLog(string conversationID)
        {
            var statusInfo = new ConversationStatusInformation();
            statusInfo.ConversationStatusEvent = E_CONVERSATION_STATUS_EVENT.CONVERSATIONSDELETE;
            statusInfo.sConversationID = conversationID;
            statusInfo.senderParty = new ConversationParty(m_User.sContactId);
            statusInfo.dateTimeSent = System.DateTime.UtcNow;
            // The id goes both into sListIDs and sConversationID; the delete request carries the
            // target in the list.
            statusInfo.sListIDs.Add(conversationID);

            ErrorInfo err;
            var response = m_User._Client._ConversationController.SendConversationStatus(statusInfo, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Sends a conversation read state request to the server.
        /// </summary>
        /// <returns></returns>
        public bool SetConversationLogRead(string conversationID)
        {
            var statusInfo = new ConversationStatusInformation();
            statusInfo.ConversationStatusEvent = E_CONVERSATION_STATUS_EVENT.CONVERSATIONSREAD;
            statusInfo.senderParty = new ConversationParty(m_User.sContactId);
            statusInfo.dateTimeSent = System.DateTime.UtcNow;
            statusInfo.sListIDs.Add(conversationID);
            statusInfo.sConversationID = conversationID;

            ErrorInfo err;
            var response = m_User._Client._ConversationController.SendConversationStatus(statusInfo, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        #endregion

        #region Unread Messages

        /// <summary>
        /// Gets the count of all unread conversation messages. This may take some time if no cached value is available.
        /// </summary>
        public long? GetUnreadMessageCount(bool bForceRefresh)
        {
            ErrorInfo err;
            var response = m_User._Client._ConversationController.GetUnreadMessageCount(bForceRefresh, out err);
            // Checks err, not the return value. A null count with no error leaves LastError
            // unchanged.
            if (err != null)
            {
                m_User.LastError = err;
            }
            return response;
        }

        /// <summary>
        /// Gets conversation ids of all unread conversations.
        /// </summary>
        public bool GetUnreadIDs(ref List<string> conversationIds)
        {
            ErrorInfo err;
            var response = m_User._Client._ConversationController.GetUnreadIDs(ref conversationIds, out err);
            if (!response)
            {
                m_User.LastError = err;
            }
            return response;
        }

        #endregion
    }
}
