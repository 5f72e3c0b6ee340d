using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using ENetCLRLib;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>Buddy list and favourites, tasks and appointments, AV signalling, chat.</summary>
    public class PersonalJobTests : JobTestBase
    {
        [Fact]
        public void FavouritesGroupsAndTheXmlStoreAreKeptOnTheServer()
        {
            // Jay must exist before Ivy's directory search, because his card is found by the
            // second word of his display name.
            UCUser ivy = NewUser("ivy"), jay = NewUser("jay");
            User ivyUser = LogOn(ivy);

            ContactGroupList favourites = ivyUser.ClientContent.GetGroupLists().First();
            var team = new ContactGroup { GroupName = "Team" };
            Assert.True(ivyUser.ClientContent.AddGroup(favourites, ref team), ivyUser.LastError?.sError);
            var card = (NetDatabaseContact)ivyUser.Contacts.Find(jay.DisplayName.Split(' ')[1]).Single();
            Assert.NotNull(ivyUser.ClientContent.AddContact(ivyUser.ClientContent.GetGroups().Single(g => g.GroupName == "Team"), card));
            // The check reads the bytes the server holds, not the client's cached copy, so it
            // proves the group and contact were written back.
            string stored = Encoding.UTF8.GetString(ivy.Content.osXMLContent.mValue);
            Assert.Contains("Team", stored);
            Assert.Contains(jay.ContactId, stored);

            // The XML store: one transaction at a time, writes get a new revision.
            ClientContentXML xml = ivyUser.ClientContentXML;
            Assert.True(xml.StartTransaction());
            // A second StartTransaction fails while the first is still open.
            Assert.False(xml.StartTransaction());
            Assert.True(xml.GetClientXmlContent(out XDocument document));
            document.Root.SetAttributeValue("checked", "yes");
            Assert.True(xml.SetClientXmlContent(document, out string revision), ivyUser.LastError?.sError);
            // The revision returned by the write is the server's new content revision for the
            // account.
            Assert.Equal(ivy.ContentRevision.ToString(), revision);
            // Reverting only ends the transaction. The next check shows that the content already
            // written stays on the server.
            Assert.True(xml.RevertTransaction());
            Assert.False(xml.IsInTransaction);
            Assert.Contains("checked=\"yes\"", Encoding.UTF8.GetString(ivy.Content.osXMLContent.mValue));
        }

        [Fact]
        public void BuddyListIsEditedOnceTheServerAnswersAgain()
        {
            UCUser quin = NewUser("quin");
            User quinUser = LogOn(quin);

            // The server fails to read the stored content once (its handler meets no content).
            var stored = quin.Content;
            // While Content is null, the server cannot answer the content request, so
            // GetGroupLists returns null.
            quin.Content = null;
            Assert.Null(quinUser.ClientContent.GetGroupLists());
            quin.Content = stored;

            var team = new ContactGroup { GroupName = "Team" };
            // The group list is built fresh rather than taken from the failed read. Success shows
            // that AddGroup reads the content again instead of relying on a failed cache.
            Assert.True(quinUser.ClientContent.AddGroup(new ContactGroupList("100", "Favorites"), ref team), quinUser.LastError?.sError);
            Assert.Contains("Team", Encoding.UTF8.GetString(quin.Content.osXMLContent.mValue));
        }

        /// <summary>The directory card of another user of the stand-in, as the buddy list stores it.</summary>
        private static NetDatabaseContact Card(User user, UCUser of)
        {
            // The search by surname may return several cards, so the SIP address picks the one
            // belonging to the given user. A display name with fewer than two words throws here.
            return user.Contacts.Find(of.DisplayName.Split(' ')[1]).Cast<NetDatabaseContact>().Single(c => c.sSIPAddress == of.ContactId);
        }

        [Fact]
        public void BatchAddAfterAStoredContactGivesTheNewContactItsOwnEntry()
        {
            UCUser rex = NewUser("rex"), sam = NewUser("sam"), tom = NewUser("tom");
            User rexUser = LogOn(rex);
            var team = new ContactGroup { GroupName = "Team" };
            Assert.True(rexUser.ClientContent.AddGroup(new ContactGroupList("100", "Favorites"), ref team), rexUser.LastError?.sError);
            NetDatabaseContact samCard = Card(rexUser, sam), tomCard = Card(rexUser, tom);
            // Sam is first stored through the group with id g:G780, so he already has a contact
            // entry before the batch add.
            Assert.NotNull(rexUser.ClientContent.AddContact(rexUser.ClientContent.GetGroups().Single(g => g.GroupId == "g:G780"), samCard));

            // Sam is stored already, Tom is new: both go into Team, each under an id of its own.
            Assert.NotNull(rexUser.ClientContent.AddContacts(rexUser.ClientContent.GetGroups().Single(g => g.GroupName == "Team"), new List<NetDatabaseContact> { samCard, tomCard }));
            XDocument stored = XDocument.Parse(Encoding.UTF8.GetString(rex.Content.osXMLContent.mValue));
            List<string> ids = stored.Descendants("contact").Select(c => c.Attribute("id").Value).ToList();
            // Two distinct ids mean Sam kept his stored id and Tom received a new one, rather than
            // the two sharing an id.
            Assert.Equal(2, ids.Distinct().Count());
            Assert.Contains(tom.ContactId, stored.ToString());
            XElement teamGroup = stored.Descendants("group").Single(g => g.Attribute("name").Value == "Team");
            // Both sorted sequences are compared, so Team's items must reference exactly the
            // stored contact ids, whatever their order.
            Assert.Equal(ids.OrderBy(i => i), teamGroup.Elements("item").Select(i => i.Attribute("id").Value).OrderBy(i => i));
        }

        [Fact]
        public void BatchAddReturnsEachContactUnderItsOwnStoreId()
        {
            UCUser uma = NewUser("uma"), val = NewUser("val"), wes = NewUser("wes");
            User umaUser = LogOn(uma);
            NetDatabaseContact valCard = Card(umaUser, val), wesCard = Card(umaUser, wes);

            // No contact is stored beforehand, so both cards are new in this batch.
            List<ClientContentContact> added = umaUser.ClientContent.AddContacts(umaUser.ClientContent.GetGroups().Single(g => g.GroupId == "g:G780"), new List<NetDatabaseContact> { valCard, wesCard });
            Assert.NotNull(added);
            XDocument stored = XDocument.Parse(Encoding.UTF8.GetString(uma.Content.osXMLContent.mValue));
            // Single throws if a SIP address appears in more than one contact element, which also
            // guards against duplicates.
            Func<UCUser, string> storeId = u => stored.Descendants("contact").Single(c => c.Element("SIPAddress").Value == u.ContactId).Attribute("id").Value;
            // The returned list follows the input order (Val, then Wes), and each entry carries
            // the id written to the store.
            Assert.Equal(new[] { storeId(val), storeId(wes) }, added.Select(c => c.sContactId));
        }

        [Fact]
        public void ContentChangeFromTheServerIsTakenWhileTheContentCannotBeRead()
        {
            UCUser yan = NewUser("yan");
            User yanUser = LogOn(yan);
            // This first read succeeds, so the client holds loaded content before the change
            // notification arrives.
            Assert.NotNull(yanUser.ClientContent.GetGroupLists());

            // Another device changed the content; this one cannot read it back just then.
            var stored = yan.Content;
            yan.Content = null;
            // The argument is BER-encoded and wrapped in an open type, the form in which an invoke
            // arrives from the connection.
            var changed = new AsnMyUpdateClientContentArgument { u8sNewRevision = new Asn1UTF8String("2") };
            var encoded = new Asn1BerEncodeBuffer();
            changed.Encode(encoded, true);
            var message = new InvokePDU(1, 0, (long)ENetUCOperation.MyUpdateClientContent, new Asn1OpenType(encoded));
            // The invoke goes straight into the client's protocol handler, without the network.
            // Record.Exception returns null only if handling it threw nothing, even though the
            // content cannot be read.
            Assert.Null(Record.Exception(() => yanUser._Client._Connection.protocol.OnInvoke(message)));
            yan.Content = stored;
            // After the content is restored, reading works again, so the failed refresh did not
            // leave the client stuck.
            Assert.NotNull(yanUser.ClientContent.GetGroupLists());
        }

        [Fact]
        public void FavouritesAreLoadedOnceTheServerAnswersAgain()
        {
            UCUser zoe = NewUser("zoe"), abe = NewUser("abe");
            User zoeUser = LogOn(zoe);
            // The favourite is written by the first logon, so it exists on the server before the
            // second device starts.
            Assert.NotNull(zoeUser.ClientContent.AddContact(zoeUser.ClientContent.GetGroups().Single(g => g.GroupId == "g:G780"), Card(zoeUser, abe)));

            // Another device of the same user starts while the server cannot read the content.
            User zoeTablet = LogOn(zoe);
            var stored = zoe.Content;
            zoe.Content = null;
            Assert.Null(zoeTablet.ClientContent.GetGroupLists());
            zoe.Content = stored;

            // The earlier load failed, so this call must fetch the content again. Single shows
            // that Abe's entry arrived exactly once.
            List<ClientContentContact> favourites = zoeTablet.ClientContent.GetClientContacts(new ClientContactsFindExtendedOptions());
            Assert.NotNull(favourites);
            Assert.Equal(abe.ContactId, favourites.Single().sPresenceId);
        }

        [Fact]
        public void ContactRemovedWithoutGroupsLeavesEveryGroup()
        {
            UCUser bea = NewUser("bea"), cal = NewUser("cal");
            User beaUser = LogOn(bea);
            var team = new ContactGroup { GroupName = "Team" };
            Assert.True(beaUser.ClientContent.AddGroup(new ContactGroupList("100", "Favorites"), ref team), beaUser.LastError?.sError);
            NetDatabaseContact calCard = Card(beaUser, cal);
            ClientContentContact favourite = beaUser.ClientContent.AddContact(beaUser.ClientContent.GetGroups().Single(g => g.GroupId == "g:G780"), calCard);
            // Adding the same card to a second group reuses the contact, so the result lists both
            // group ids.
            ClientContentContact inBoth = beaUser.ClientContent.AddContact(beaUser.ClientContent.GetGroups().Single(g => g.GroupName == "Team"), calCard);
            Assert.Equal(2, inBoth.groupIDs.Count);

            // A null group list means every group: the contact's item in g:G780 and in Team, and
            // the contact entry itself, all go.
            Assert.True(beaUser.ClientContent.RemoveContact((List<ContactGroup>)null, favourite), beaUser.LastError?.sError);
            XDocument stored = XDocument.Parse(Encoding.UTF8.GetString(bea.Content.osXMLContent.mValue));
            Assert.Empty(stored.Descendants("contact"));
            Assert.Empty(stored.Descendants("item"));
        }

        [Fact]
        public void TasksAppointmentsAndActivitiesAreStored()
        {
            UCUser kai = NewUser("kai"), lou = NewUser("lou");
            User kaiUser = LogOn(kai), louUser = LogOn(lou);

            // Add returns the new task's id. An empty result signals failure, and the server's
            // error text is then shown.
            string id = kaiUser.Tasks.Add(new NetDatabaseTask { sSubject = "Send offer", sOwner = kai.Name, eState = E_TASK_STATE.NOT_STARTED, dateStartDate = DateTime.UtcNow });
            Assert.False(string.IsNullOrEmpty(id), kaiUser.LastError?.sError);
            Assert.True(kaiUser.Tasks.SetState(E_TASK_STATE.IN_PROGRESS, id));
            Assert.True(kaiUser.Tasks.SetReminder(id, true, DateTime.UtcNow.AddHours(1)));
            NetDatabaseTask task = kaiUser.Tasks.GetEntries(new NetDatabaseTaskFindExtendedOptions()).Single();
            Assert.Equal(E_TASK_STATE.IN_PROGRESS, task.eState);
            Assert.True(task.bReminderActive);
            Assert.Equal(1, kaiUser.Tasks.GetEntriesCount(new NetDatabaseTaskFindOptions()));
            Assert.True(kaiUser.Tasks.Remove(id));
            // kai.Tasks is the server's list, so the removal reached the server.
            Assert.Empty(kai.Tasks);

            // The meeting began five minutes ago and ends in 55, so it spans the current time and
            // is what GetActualEntriesForUser returns below.
            var meeting = new AppointmentEntry { sEntryID = "apt-review", sSubject = "Review", sOwner = kai.Name, bIsValid = true, dateStart = DateTime.UtcNow.AddMinutes(-5), dateEnd = DateTime.UtcNow.AddMinutes(55), lDuration = 60 };
            Assert.True(kaiUser.Appointments.SetEntry(meeting), kaiUser.LastError?.sError);
            Assert.Equal("Review", kaiUser.Appointments.GetAllEntriesForUser(kai.Name, new AppointmentEntryFindExtendedOptions()).Single().sSubject);
            Assert.Single(kaiUser.Appointments.GetActualEntriesForUser(kai.Name, new AppointmentEntryFindExtendedOptions()));
            Assert.True(kaiUser.Appointments.RemoveEntry("apt-review"), kaiUser.LastError?.sError);
            Assert.Empty(kai.Appointments);

            // An activity source pushes content to a user.
            var pushes = new List<GetActivityContentPushArgs>();
            louUser.Activities.GetEvents();
            louUser.Activities.SourceContentPush += (o, e) => { lock (pushes) pushes.Add(e); };
            // Kai is not yet registered as an activity source, so this first push fails.
            Assert.False(kaiUser.Activities.SetContentPush(lou.ContactId, Encoding.UTF8.GetBytes("hello"), "text/plain"));
            // Registering as a source goes through the admin interface, which needs its own login.
            Assert.True(kaiUser.Admin.Login("admin", "admin", "127.0.0.1", Server.Port), kaiUser.LastError?.sError);
            Assert.True(kaiUser.Admin.RegisterAsActivitySource("crm"), kaiUser.LastError?.sError);
            Assert.True(kaiUser.Activities.SetContentPush(lou.ContactId, Encoding.UTF8.GetBytes("hello"), "text/plain"), kaiUser.LastError?.sError);
            // The push reaches Lou as an event, so the test waits until exactly one push has
            // arrived.
            Assert.True(Eventually(() => { lock (pushes) return pushes.Count == 1; }), "push");
            Assert.True(kaiUser.Activities.SetEntryList(1, kai.Name, "crm", new List<ActivityEntry> { new ActivityEntry { sId = "a1", sContentText = "Offer sent", dateStart = DateTime.UtcNow } }), kaiUser.LastError?.sError);
            // The entry list is checked in the server's stored activities, found by its id a1.
            Assert.Equal("Offer sent", Server.Activities.Single(a => a.u8sId.mValue == "a1").u8sContentText.mValue);
        }

        [Fact]
        public void AvCallIsSignalledAndStunTurnConfigured()
        {
            UCUser max = NewUser("max"), ned = NewUser("ned");
            User maxUser = LogOn(max), nedUser = LogOn(ned);
            var events = new List<AVCallEventArgs>();
            nedUser.AVCall.AVConversationEvent += (o, e) => { lock (events) events.Add(e); };

            var call = new AVCallAndConnectionId();
            // The make-call result is filled by ref with the call id and the endpoint id used by
            // the alert below.
            Assert.True(maxUser.AVCall.AVMakeCall(new AVMakeCallArgument { sUriFrom = max.ContactId, sUriTo = ned.ContactId, sContentType = "application/sdp", lCallType = 1 }, ref call), maxUser.LastError?.sError);
            Assert.False(string.IsNullOrEmpty(call.sCallId));
            Assert.True(Eventually(() => { lock (events) return events.Any(e => e.EventType == E_AV_EVENTTYPE.AV_NEWCALL); }));

            // The alert targets the endpoint returned by AVMakeCall and comes from a made-up
            // endpoint of Max.
            Assert.True(maxUser.AVCall.RaiseAVAlertEvent(new AVAlertArgument { sCallId = call.sCallId, sUriTo = ned.ContactId, sContentType = "application/sdp", endpointIdFrom = new AVEndpointId("max-ep", ""), endpointIdTo = new AVEndpointId(call.sEndpointId, "") }), maxUser.LastError?.sError);
            Assert.True(Eventually(() => { lock (events) return events.Any(e => e.EventType == E_AV_EVENTTYPE.AV_ALERT); }));

            Assert.True(maxUser.AVCall.AskServerForSTUNandTURNConfig(5000, true, out List<STUNandTURNData> config));
            Assert.Equal("stun:127.0.0.1:3478", config.Single().URIList.Single());
            Assert.Equal("turnuser", config.Single().sUsername);
        }

        [Fact]
        public void ChatConversationIsCreatedWrittenReadAndLogged()
        {
            UCUser oli = NewUser("oli"), pia = NewUser("pia");
            User oliUser = LogOn(oli), piaUser = LogOn(pia);
            var received = new List<ConversationEventArgs>();
            piaUser.Conversation.ConversationEvent += (o, e) => { lock (received) received.Add(e); };

            string conversation = null;
            // The conversation id starts as null and is filled by Create.
            Assert.True(oliUser.Conversation.Create(new ConversationParty(pia.ContactId), ref conversation), oliUser.LastError?.sError);
            Assert.True(oliUser.Conversation.SendMessage(conversation, "m1", "Lunch?"), oliUser.LastError?.sError);
            Assert.True(Eventually(() => { lock (received) return received.Any(e => e.MessageInfo != null && e.MessageInfo.sMessageBody == "Lunch?"); }));

            // Pia's unread count rises to one on receipt, and sending the read status for m1
            // brings it back to zero.
            Assert.Equal(1, piaUser.Conversation.GetUnreadMessageCount(true));
            Assert.True(piaUser.Conversation.SendMessageReadStatus(conversation, "m1"), piaUser.LastError?.sError);
            Assert.Equal(0, piaUser.Conversation.GetUnreadMessageCount(true));

            ConversationLog log = piaUser.Conversation.GetLog(conversation, null, null).Single();
            Assert.Equal("Lunch?", log.listMessages.Single().sMessageBody);
            // The log names both parties, Oli and Pia.
            Assert.Equal(2, log.listAllConversationParties.Count);
        }
    }
}
