using System;
using System.Collections.Generic;
using System.Linq;
using UCServerConnector.Model;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>Own presence and rights; contacts, their presence and contact-status searches.</summary>
    public class PresenceJobTests : JobTestBase
    {
        [Fact]
        public void OwnAbsentStateNoteAndIdleStateReachTheServer()
        {
            UCUser account = NewUser("dora");
            User dora = LogOn(account);

            Assert.True(dora.SetMyAbsentState(E_ABSENTSTATE.OUTOFOFFICE), dora.LastError?.sError);
            Assert.True(dora.GetMyAbsentState(out AbsentState absent));
            Assert.Equal(E_ABSENTSTATE.OUTOFOFFICE, absent.eAbsentState);
            // The server's presence for the account maps OUTOFOFFICE onto the primary state
            // ABSENT.
            Assert.Equal(E_CONTACT_STATE_PRIMARY.ABSENT, Common.GetContactPresenceState(Server.PresenceOf(account)));

            Assert.True(dora.ResetAbsentState());
            Assert.True(dora.SetMyCustomNote("at the fair"));
            Assert.True(dora.SetIdleState(E_CONTACT_STATE_PRIMARY.DONOTDISTURB));
            Assert.Equal("at the fair", account.Note);
            Assert.Equal(E_CONTACT_STATE_PRIMARY.DONOTDISTURB, Common.GetContactPresenceState(Server.PresenceOf(account)));
            // The user's own contact is updated from server events, so the note shows up there
            // only after some delay.
            Assert.True(Eventually(() => dora.GetMyContact().customNote.sNote == "at the fair"));
        }

        [Fact]
        public void RightsAreGrantedAfterAChallenge()
        {
            UCUser eve = NewUser("eve"), fred = NewUser("fred");
            User eveUser = LogOn(eve), fredUser = LogOn(fred);

            // Opening a contact that grants no rights asks its owner for them.
            Assert.Single(fredUser.Contacts.Open(eve.ContactId, false, true));
            Assert.Single(eve.Challenges);
            // Eve asks the server for her pending challenges, and Fred is the only asker.
            Assert.True(eveUser.AskServerForRightChallenge(5000, true, out List<NetDatabaseContact> askers), eveUser.LastError?.sError);
            Assert.Equal(fred.ContactId, askers.Single().sSIPAddress);

            Assert.True(eveUser.SetMyDynamicRights(new List<UserDynamicRights> { new UserDynamicRights(fred.ContactId, E_DYNAMIC_RIGHT_LEVEL.TEAM_MEMBER) }), eveUser.LastError?.sError);
            var rights = new List<UserDynamicRights>();
            Assert.True(eveUser.GetMyDynamicRights(ref rights));
            Assert.Equal(E_DYNAMIC_RIGHT_LEVEL.TEAM_MEMBER, rights.Single(r => r.sContactID == fred.ContactId).eDynamicRightLevel);
            // Granting Fred a rights level clears the challenge he raised.
            Assert.Empty(eve.Challenges);
        }
    }
}
