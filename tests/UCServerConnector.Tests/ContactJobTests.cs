/*
 * Covers contact search, opening and closing contacts and following their presence, and
 * contact-status searches. The presence changes made by one logged-on user reach another through
 * events, so the checks poll with Eventually. Closing is checked on the server's session record as
 * well as in the connector.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using UCServerConnector.Model;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>Contact search, opened contacts with their presence changes, contact-status searches.</summary>
    public class ContactJobTests : JobTestBase
    {
        [Fact]
        public void FoundContactIsOpenedFollowedAndClosed()
        {
            UCUser gina = NewUser("gina"), hank = NewUser("hank");
            User ginaUser = LogOn(gina), hankUser = LogOn(hank);

            // The second word of a display name such as "name Tester5" is "Tester5", which is
            // unique per test user, so the search finds exactly one contact.
            var found = ginaUser.Contacts.Find(hank.DisplayName.Split(' ')[1]);
            Assert.Equal(hank.ContactId, ((NetDatabaseContact)found.Single()).sSIPAddress);

            var changes = new List<EventingArgs.ContactChangeArgs>();
            ginaUser.Contacts.ContactChangesEvent += (o, e) => { lock (changes) changes.Add(e); };
            Contact opened = ginaUser.Contacts.Open(new List<string> { hank.ContactId }).Single();
            // A freshly logged-on user's contact opens with the primary presence state AVAILABLE.
            Assert.Equal(E_CONTACT_STATE_PRIMARY.AVAILABLE, Common.GetContactPresenceState(opened.lPresenceState));

            Assert.True(hankUser.SetMyAbsentState(E_ABSENTSTATE.BUSY));
            // Setting the BUSY absent state must turn into the ABSENT primary state of the opened
            // contact, and at least one change event must arrive.
            Assert.True(Eventually(() => Common.GetContactPresenceState(ginaUser.Contacts.GetOpenedContact(hank.ContactId).lPresenceState) == E_CONTACT_STATE_PRIMARY.ABSENT));
            Assert.True(Eventually(() => { lock (changes) return changes.Count > 0; }));

            Assert.True(ginaUser.Contacts.Close(new List<string> { hank.ContactId }));
            Assert.False(ginaUser.Contacts.IsContactOpen(hank.ContactId));
            // Closing removes the contact both from the connector's open set and from the server's
            // session.
            Assert.DoesNotContain(hank.ContactId, Server.Sessions(gina).Single().OpenedContacts);
        }

        [Fact]
        public void ContactStatusSearchReportsChangesUntilClosed()
        {
            UCUser ida = NewUser("ida"), jon = NewUser("jon");
            User idaUser = LogOn(ida), jonUser = LogOn(jon);
            var search = Guid.NewGuid();
            var events = new List<ContactStatusResultEntry>();
            idaUser.ContactStatus.ContactStatusChangesEvent += (o, e) => { lock (events) events.Add(e.NewValue); };

            Assert.True(idaUser.ContactStatus.GetStatusRequest(new List<string> { jon.ContactId }, search, out var states, true), idaUser.LastError?.sError);
            Assert.Equal(jon.ContactId, states.Single().sContactID);

            Assert.True(jonUser.SetMyCustomNote("back at 3"));
            // A set note shows as the NOTESET bit in the presence state, so the bit is tested with
            // a bitwise AND.
            Assert.True(Eventually(() => { lock (events) return events.Any(e => e.sContactID == jon.ContactId && (e.lPresenceState & (long)E_CONTACT_STATES_ADDITIONAL.NOTESET) != 0); }));

            Assert.True(idaUser.ContactStatus.CloseStatusRequest(search));
            // Closing the search removes it from the server's session.
            Assert.Empty(Server.Sessions(ida).Single().StatusSearches);
        }
    }
}
