using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using UCServerConnector.Eventing;
using UCServerConnector.Model;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>Capabilities and server settings, admin, the event store and diagnostics.</summary>
    public class ServerJobTests : JobTestBase
    {
        [Fact]
        public void CapabilitiesSettingsLicencesAndPushRegistration()
        {
            UCUser quinn = NewUser("quinn"), rae = NewUser("rae");
            User quinnUser = LogOn(quinn), raeUser = LogOn(rae);

            string xml = quinnUser.Capabilities.GetClientCapabilityXML_AVChat(true, false).ToString();
            Assert.True(quinnUser.Capabilities.SetClientCapabilities(xml), quinnUser.LastError?.sError);
            // Capabilities are stored on the server asynchronously, so the test waits until the
            // account's stored value is non-empty before Rae reads it.
            Assert.True(Eventually(() => quinn.Capabilities.Length > 0));
            Assert.True(raeUser.Capabilities.GetCapabilities(quinn.ContactId, out ClientCapabilityData data), raeUser.LastError?.sError);
            // The XML Rae reads must match the string Quinn sent.
            Assert.Equal(xml, data.sXMLContent.ToString());

            Assert.True(quinnUser.ServerSettings.GetLicensedFeatureCount(out LicensedFeatureCount licences), quinnUser.LastError?.sError);
            Assert.Equal("USER LINES CLIENTS REPLICATOR ANALYTICS", string.Join(" ", licences.GetFeatureCountInfo.Select(f => f.Feature)));
            Assert.Equal("127.0.0.1", quinnUser.ServerSettings.GetMetaSettings().sMetaServer);
            // Only the call's success is checked here. The returned rights are not examined.
            Assert.True(quinnUser.ServerSettings.GetSettingsGlobalDynamicRights(out UserDynamicRights global));

            Assert.True(quinnUser.ServerSettings.AppsRegisterPush(new AppsRegisterPushArgument { lRegisterType = (long)E_APPSPUSH_OPERATION.REGISTER_PUSH, sDeviceId = "phone-1", sPushId = "p", sPushChannelId = "c" }), quinnUser.LastError?.sError);
            // The server keeps a registration as device id, channel id and push id, joined by
            // vertical bars.
            Assert.Equal("phone-1|c|p", quinn.PushRegistrations.Single());
        }

        [Fact]
        public void AdminManagesUsersGroupsAndReadsSettings()
        {
            UCUser sam = NewUser("sam");
            // The User is created without LogOn. Admin calls work through their own Login.
            var adminUser = new User(Guid.NewGuid(), "console", E_CLIENTAPPID.MOBILE_SDK, "");
            // A wrong password makes the admin login fail before the right one is tried.
            Assert.False(adminUser.Admin.Login("admin", "wrong", "127.0.0.1", Server.Port));
            Assert.True(adminUser.Admin.Login("admin", "admin", "127.0.0.1", Server.Port), adminUser.LastError?.sError);

            Assert.True(adminUser.Admin.UserExists(sam.Name));
            Assert.True(adminUser.Admin.CreateUser("sip:tom@uc.test", "tom", "pw-tom", "399", ""), adminUser.LastError?.sError);
            Assert.Equal("sip:tom@uc.test", Server.Users["tom"].ContactId);
            Assert.Contains(adminUser.Admin.GetUserProfiles(E_USERPROFILE_FILTER.NOSTATEFILTER, false), p => p.sUserName == "tom");
            // Removal is by SIP address, yet the server's user table is keyed by user name.
            Assert.True(adminUser.Admin.RemoveUser("sip:tom@uc.test"));
            Assert.False(Server.Users.ContainsKey("tom"));

            var group = new GroupProfile { sGroupName = "Sales", sObjectGuid = Guid.NewGuid().ToString(), memberDNPathList = new List<string> { sam.Name },
                groupRightDetails = new UserDynamicRights("sip:sales@uc.test", E_DYNAMIC_RIGHT_LEVEL.TEAM_MEMBER), groupLeaderRightDetails = new UserDynamicRights("sip:sales@uc.test", E_DYNAMIC_RIGHT_LEVEL.PERSONAL) };
            Assert.True(adminUser.Admin.CreateNewGroupProfile(group), adminUser.LastError?.sError);
            Assert.Equal("Sales", adminUser.Admin.GetGroupProfileByGuid(group.sObjectGuid).sGroupName);
            group.sPhoneNumber = "500";
            Assert.True(adminUser.Admin.UpdateGroupProfile(group));
            // The update is checked in the server's stored group, found by the object GUID.
            Assert.Equal("500", Server.Groups.Single(g => g.u8sobjectGUID.mValue == group.sObjectGuid).u8sPhoneNumber.mValue);
            Assert.True(adminUser.Admin.RemoveGroupProfile(group));

            Assert.True(adminUser.Admin.GetUserManagerSettings(out UserManagerSettings um), adminUser.LastError?.sError);
            Assert.True(adminUser.Admin.GetDatabaseManagerSettings(out DatabaseManagerSettings db), adminUser.LastError?.sError);
            Assert.Equal("ucserver", db.sDatabaseName);
        }

        [Fact]
        public void EventStoreKeepsEventsForPollingAndDiagnosticsListThem()
        {
            UCUser uma = NewUser("uma"), vic = NewUser("vic");
            User umaUser = LogOn(uma), vicUser = LogOn(vic);
            umaUser.bStoreEvents = true;
            // Storing is switched on before the session is created. The session then keeps only
            // contact change events.
            ClientEventSession session = umaUser.CreateEventSession(60);
            session.AddEventTypes(new List<E_UCEVENTSTORE_ARG_TYPE> { E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs }, false);
            // Uma opens Vic's contact, so his note change produces a contact change event for her.
            umaUser.Contacts.Open(new List<string> { vic.ContactId });

            Assert.True(vicUser.SetMyCustomNote("in a meeting"));
            // The etag is taken after the change is sent. next starts empty and is filled by
            // GetEvents.
            Guid etag = session.GetCurrentETag(), next = Guid.Empty;
            Assert.True(Eventually(() => session.GetHasEvents(etag)));
            List<EventStorageItem> events = session.GetEvents(etag, ref next);
            Assert.NotEmpty(events);
            Assert.NotEqual(etag, next);
            // GetEvents moves to a new etag, after which no event is pending.
            Assert.False(session.GetHasEvents(next));

            DataSet clients = new ConnectorAnalyse().getUserGUIDs();
            // Some row of the diagnostic table must contain Uma's user name in one of its cells.
            // Null cells count as empty text.
            Assert.Contains(clients.Tables[0].Rows.Cast<DataRow>(), r => r.ItemArray.Any(v => (v?.ToString() ?? "").Contains(uma.Name)));
            Assert.NotEmpty(new ConnectorAnalyse().getClientEventStore().Tables);
        }
    }
}
