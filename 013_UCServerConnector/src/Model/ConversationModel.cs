/*
 * Converts chat conversation data between the protocol's ASN.1 types and plain classes. Each
 * constructor that takes an Asn* object decodes it, and GetAsnObject builds a new Asn* object for
 * sending. ConversationParty is used by the other types, and its ToAsn and FromAsn helpers convert
 * party lists in both directions. When decoding, an absent integer becomes 0, an absent boolean
 * false, an absent time DateTime.MinValue and an absent list an empty list. When encoding, every
 * field is written except a null sender party. ConversationLogFilter can only be encoded and
 * ConversationLog can only be decoded.
 */
namespace UCServerConnector.Model
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Com.Garlabex.Asn1.Runtime;
    using ENetASNLibV4;

    /// <summary>A participant of a chat conversation: a user (contact id) or an address (SMS, e-mail).</summary>
    public class ConversationParty
    {
        public string sContactID;
        public string sDisplayName = "";
        public string sAddress = "";
        /// <summary>
        /// A party built with the public constructor keeps this default. A decoded party takes the
        /// type that was sent, or the enum's zero value when none was sent.
        /// </summary>
        public E_CONVERSATION_ADDRESSTYPE eAddressType = E_CONVERSATION_ADDRESSTYPE.USERUSER;
        public bool bConversationAdmin;

        /// <summary>
        /// Only the contact id is set here. Display name and address keep their empty-string
        /// defaults.
        /// </summary>
        public ConversationParty(string sContactID)
        {
            this.sContactID = sContactID;
        }

        internal ConversationParty(AsnConversationParty asnParty)
        {
            sContactID = Common.Asn1ToString(asnParty.u8sContactID);
            sDisplayName = Common.Asn1ToString(asnParty.u8sDisplayName);
            sAddress = Common.Asn1ToString(asnParty.u8sAddress);
            // A missing iAddressType is cast from 0, so it becomes the enum's zero value rather
            // than the field default.
            eAddressType = (E_CONVERSATION_ADDRESSTYPE)(asnParty.iAddressType == null ? 0 : asnParty.iAddressType.mValue);
            // A missing admin flag reads as false, the same as an explicit false.
            bConversationAdmin = asnParty.bConversationAdmin != null && asnParty.bConversationAdmin.mValue;
        }

        internal AsnConversationParty GetAsnObject()
        {
            return new AsnConversationParty
            {
                u8sContactID = Common.EnsureAsn1String(sContactID),
                u8sDisplayName = Common.EnsureAsn1String(sDisplayName),
                u8sAddress = Common.EnsureAsn1String(sAddress),
                iAddressType = new Asn1Integer((long)eAddressType),
                bConversationAdmin = new Asn1Boolean(bConversationAdmin)
            };
        }

        internal static AsnConversationPartyList ToAsn(IEnumerable<ConversationParty> parties)
        {
            // A null sequence encodes as an empty list, and null entries are skipped. For example,
            // [a, null, b] encodes as two parties.
            return new AsnConversationPartyList((parties ?? new ConversationParty[0]).Where(p => p != null).Select(p => p.GetAsnObject()).ToArray());
        }

        internal static List<ConversationParty> FromAsn(AsnConversationPartyList parties)
        {
            // The caller always gets a list object. A missing list, or a list without elements,
            // decodes to an empty list.
            return parties == null || parties.elements == null ? new List<ConversationParty>() : parties.elements.Select(p => new ConversationParty(p)).ToList();
        }
    }

    /// <summary>
    /// A status event of a conversation (create, enter, leave, read, delete, ...), sent by a party
    /// to the receivers or, without receivers, to the whole conversation; sListIDs names the
    /// messages or conversations it is about.
    /// </summary>
    public class ConversationStatusInformation
    {
        public E_CONVERSATION_STATUS_EVENT ConversationStatusEvent;
        public string sConversationID = "";
        public ConversationParty senderParty;
        public List<ConversationParty> listReceiverParties = new List<ConversationParty>();
        /// <summary>
        /// The time is taken when the object is constructed, so an event built now and sent later
        /// carries its creation time unless this field is set again.
        /// </summary>
        public DateTime dateTimeSent = DateTime.UtcNow;
        public List<string> sListIDs = new List<string>();

        public ConversationStatusInformation()
        {
        }

        internal ConversationStatusInformation(AsnConversationStatus asnStatus)
        {
            ConversationStatusEvent = (E_CONVERSATION_STATUS_EVENT)(asnStatus.iStatusEvent == null ? 0 : asnStatus.iStatusEvent.mValue);
            sConversationID = Common.Asn1ToString(asnStatus.u8sConversationID);
            senderParty = asnStatus.senderParty == null ? null : new ConversationParty(asnStatus.senderParty);
            listReceiverParties = ConversationParty.FromAsn(asnStatus.receiverParties);
            // A decoded event with no send time gets DateTime.MinValue, not the current time that
            // the parameterless constructor gives.
            dateTimeSent = asnStatus.stTimeSent == null ? DateTime.MinValue : Common.FromOADate(asnStatus.stTimeSent.mValue);
            sListIDs = Common.Asn1StringListToArray(asnStatus.u8slistIDs);
        }

        internal AsnConversationStatus GetAsnObject()
        {
            // ToOADate turns each time into an OLE Automation date, and DateTime.MinValue becomes
            // 0.0. A null sender is left absent, and a null receiver list is encoded as an empty
            // list by ToAsn.
            return new AsnConversationStatus
            {
                iStatusEvent = new Asn1Integer((long)ConversationStatusEvent),
                u8sConversationID = Common.EnsureAsn1String(sConversationID),
                senderParty = senderParty == null ? null : senderParty.GetAsnObject(),
                receiverParties = ConversationParty.ToAsn(listReceiverParties),
                stTimeSent = new AsnSystemTime(dateTimeSent.ToOADate()),
                u8slistIDs = Common.StringListToASN1(sListIDs)
            };
        }
    }

    /// <summary>One chat message of a conversation.</summary>
    public class ConversationMessageInformation
    {
        public string sConversationID = "";
        public string sMessageID = "";
        public ConversationParty senderParty;
        public DateTime dateTimeSent = DateTime.UtcNow;
        public string sMessageBody = "";
        /// <summary>
        /// A message created locally defaults to USER. A decoded message takes the sent event, or
        /// the enum's zero value when none was sent.
        /// </summary>
        public E_CONVERSATION_MESSAGE_EVENT eMessageEvent = E_CONVERSATION_MESSAGE_EVENT.USER;

        public ConversationMessageInformation()
        {
        }

        internal ConversationMessageInformation(AsnConversationMessage asnMessage)
        {
            sConversationID = Common.Asn1ToString(asnMessage.u8sConversationID);
            sMessageID = Common.Asn1ToString(asnMessage.u8sMessageID);
            senderParty = asnMessage.senderParty == null ? null : new ConversationParty(asnMessage.senderParty);
            // A missing send time reads as DateTime.MinValue, the same rule as for status events.
            dateTimeSent = asnMessage.stTimeSent == null ? DateTime.MinValue : Common.FromOADate(asnMessage.stTimeSent.mValue);
            sMessageBody = Common.Asn1ToString(asnMessage.u8sMessageBody);
            eMessageEvent = (E_CONVERSATION_MESSAGE_EVENT)(asnMessage.iMessageEvent == null ? 0 : asnMessage.iMessageEvent.mValue);
        }

        internal AsnConversationMessage GetAsnObject()
        {
            // A null sender is left absent in the encoded message. Every other field is always
            // written.
            return new AsnConversationMessage
            {
                u8sConversationID = Common.EnsureAsn1String(sConversationID),
                u8sMessageID = Common.EnsureAsn1String(sMessageID),
                senderParty = senderParty == null ? null : senderParty.GetAsnObject(),
                stTimeSent = new AsnSystemTime(dateTimeSent.ToOADate()),
                u8sMessageBody = Common.EnsureAsn1String(sMessageBody),
                iMessageEvent = new Asn1Integer((long)eMessageEvent)
            };
        }
    }

    /// <summary>Which conversations a log query returns.</summary>
    public class ConversationLogFilter
    {
        /// <summary>
        /// The default window runs from DateTime.MinValue, which is encoded as OLE date 0.0, up to
        /// the moment this filter was constructed.
        /// </summary>
        public DateTime dateUTCTimeStart = DateTime.MinValue;
        public DateTime dateUTCTimeEnd = DateTime.UtcNow;
        public string sFilter = "";
        public List<string> listsConversationIDs = new List<string>();
        public bool boOnlyUnread;
        public bool boAppendAnyUnreadMessage;
        public bool boAppendOnlineConversationsMatchingConversationIDs;

        internal AsnConversationLogFilter GetAsnObject()
        {
            // All three flags are always sent as explicit booleans, false unless the caller sets
            // them.
            return new AsnConversationLogFilter
            {
                stTimeStart = new AsnSystemTime(dateUTCTimeStart.ToOADate()),
                stTimeEnd = new AsnSystemTime(dateUTCTimeEnd.ToOADate()),
                u8sFilter = Common.EnsureAsn1String(sFilter),
                u8slistConversationIDs = Common.StringListToASN1(listsConversationIDs),
                bOnlyUnread = new Asn1Boolean(boOnlyUnread),
                bAppendAnyUnreadMessage = new Asn1Boolean(boAppendAnyUnreadMessage),
                bAppendOnlineConversationsMatchingConversationIDs = new Asn1Boolean(boAppendOnlineConversationsMatchingConversationIDs)
            };
        }
    }

    /// <summary>
    /// The log of one conversation: everyone who took part, the parties of its latest state, its
    /// messages (none for an overview) and how many of them are unread.
    /// </summary>
    public class ConversationLog
    {
        public string sConversationID;
        public List<ConversationParty> listAllConversationParties;
        public List<ConversationParty> listLastConversationParties;
        public List<ConversationMessageInformation> listMessages;
        public long lUnreadMessages;

        /// <summary>
        /// Only the decoding direction exists. A log is read from the server's answer and is never
        /// encoded by this class.
        /// </summary>
        internal ConversationLog(AsnConversationLog asnLog)
        {
            sConversationID = Common.Asn1ToString(asnLog.u8sConversationID);
            listAllConversationParties = ConversationParty.FromAsn(asnLog.allParties);
            listLastConversationParties = ConversationParty.FromAsn(asnLog.lastParties);
            // A missing message list decodes to an empty list, which is what an overview log
            // carries.
            listMessages = asnLog.messages == null || asnLog.messages.elements == null ? new List<ConversationMessageInformation>()
                : asnLog.messages.elements.Select(m => new ConversationMessageInformation(m)).ToList();
            // A missing count reads as 0 unread messages.
            lUnreadMessages = asnLog.iUnreadMessages == null ? 0 : asnLog.iUnreadMessages.mValue;
        }
    }
}
