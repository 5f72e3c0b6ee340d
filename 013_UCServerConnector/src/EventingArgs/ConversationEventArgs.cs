/*
 * Carries one conversation event in one of two shapes, chosen by the constructor. The status-list
 * constructor sets EventType to CONVERSATION_STATUS and fills StatusInfo, while the message
 * constructor sets CONVERSATION_MESSAGES and fills MessageInfo. The payload of the other shape
 * keeps its null default, so a subscriber should check EventType before reading either property.
 */
using System;
using System.Collections.Generic;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    /// <summary>
    /// Defines my Conversation message data to provide if any changes occur
    /// </summary>
    public class ConversationEventArgs : System.EventArgs
    {
        private ConversationEventType m_eventType;
        private List<ConversationStatusInformation> m_statusInfos;
        private ConversationMessageInformation m_messageInfo;

        /// <summary>
        /// Both constructors replace this initial empty instance with their argument, which may be
        /// null.
        /// </summary>
        private OptionalParameters m_optionalParameters = new OptionalParameters();

        internal ConversationEventArgs(List<ConversationStatusInformation> statusInfo, OptionalParameters optionalParameters)
        {
            m_eventType = ConversationEventType.CONVERSATION_STATUS;
            m_optionalParameters = optionalParameters;
            m_statusInfos = statusInfo;
        }

        internal ConversationEventArgs(ConversationMessageInformation messageInfo, OptionalParameters optionalParameters)
        {
            m_eventType = ConversationEventType.CONVERSATION_MESSAGES;
            m_optionalParameters = optionalParameters;
            m_messageInfo = messageInfo;
        }

        /// <summary>
        /// Type of Event
        /// </summary>
        public ConversationEventType EventType
        {
            get { return m_eventType; }
        }

        private OptionalParameters OptionalParameters
        {
            get{ return m_optionalParameters; }
        }

        public List<ConversationStatusInformation> StatusInfo
        {
            get { return m_statusInfos; }
        }

        public ConversationMessageInformation MessageInfo
        {
            get { return m_messageInfo; }
        }

    }
}
