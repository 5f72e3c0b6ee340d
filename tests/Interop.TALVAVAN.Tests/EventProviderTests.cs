/*
 * Exercises event subscription on the objects a StubServer exposes. Each test adds a handler,
 * triggers the server action that raises the event, removes the handler, triggers the action
 * again, and then asserts that the handler saw only the first raise. xUnit builds a new instance
 * for each test, so every test starts from a fresh server holding one agent and its AgentPhone.
 */
using System.Collections.Generic;
using TALVAVAN;
using TALVAVAN.Stub;
using Xunit;

namespace TALVAVAN.Tests
{
    // Each coclass's events reach a caller through its *_EventProvider, which advises one
    // *_SinkHelper per handler on the server's connection point.
    public class EventProviderTests
    {
        readonly StubServer server = new StubServer("2001");
        readonly AgentPhone phone;

        /// <summary>
        /// The tests log on with the same three values that are registered for the agent here.
        /// </summary>
        public EventProviderTests()
        {
            server.AddAgent("4711", "SUPPORT", "secret");
            phone = server.AgentPhone;
        }

        [Fact]
        public void AgentPhoneEventReachesHandlerUntilItIsRemoved()
        {
            int logons = 0;
            IAgentPhoneEvents_OnLogonEventHandler handler = () => logons++;

            phone.OnLogon += handler;
            Assert.True(phone.AgentLogon("4711", "SUPPORT", "secret"));
            phone.OnLogon -= handler;
            // The logoff and the second logon give OnLogon another chance to fire after removal,
            // so logons staying at 1 is what shows the handler was detached.
            phone.AgentLogoff("4711", "SUPPORT", "secret");
            phone.AgentLogon("4711", "SUPPORT", "secret");

            Assert.Equal(1, logons);
        }

        [Fact]
        public void RemovingOneAgentPhoneHandlerLeavesTheOthersSubscribed()
        {
            var seen = new List<string>();
            IAgentPhoneEvents_OnOriginatedEventHandler originated = () => seen.Add("originated");
            // The handler reads CalledDevice(0) when the event fires, so the expected string also
            // checks that the dialed number is already set at that moment.
            IAgentPhoneEvents_OnDeliveredOutEventHandler deliveredOut = () => seen.Add("delivered " + phone.get_CalledDevice(0));
            phone.OnOriginated += originated;
            phone.OnDeliveredOut += deliveredOut;
            phone.AgentLogon("4711", "SUPPORT", "secret");

            // Only originated is removed, and the list is expected to hold just the delivered
            // entry, so the other handler must stay subscribed.
            phone.OnOriginated -= originated;
            phone.MakeCall("0612345678");

            Assert.Equal(new[] { "delivered 0612345678" }, seen);
        }

        [Fact]
        public void ApplicationEventCarriesItsArgumentUntilTheHandlerIsRemoved()
        {
            var statuses = new List<short>();
            ICCAOleServEvents_OnServersStatusEventHandler handler = status => statuses.Add(status);
            TALVAVANOleServ app = server.Application;

            app.OnServersStatus += handler;
            // 7 is raised while subscribed and 1 after removal, so only 7 is expected.
            server.Application.ServersStatusChanged(7);
            app.OnServersStatus -= handler;
            server.Application.ServersStatusChanged(1);

            Assert.Equal(new short[] { 7 }, statuses);
        }

        [Fact]
        public void HistoryEventHandsOverTheNewItemUntilTheHandlerIsRemoved()
        {
            var items = new List<HistoricItem>();
            IHistoricEvents_OnHistoNewItemEventHandler handler = item => items.Add(item);
            Historic historic = server.Historic;
            phone.AgentLogon("4711", "SUPPORT", "secret");

            historic.OnHistoNewItem += handler;
            // Making and clearing a call adds a history item here; the second call, made after
            // removal, adds another item the handler must not see.
            phone.MakeCall("0612345678");
            phone.ClearConnection();
            historic.OnHistoNewItem -= handler;
            phone.MakeCall("0698765432");
            phone.ClearConnection();

            // The one item the handler received must equal the first entry in the history.
            Assert.Equal(new[] { historic.GetItemByIndex(0) }, items);
        }

        [Fact]
        public void RecorderEventReachesHandlerUntilItIsRemoved()
        {
            var possible = new List<int>();
            INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler handler = status => possible.Add(status);
            NiceRecorder recorder = server.NiceRecorder;
            phone.AgentLogon("4711", "SUPPORT", "secret");

            recorder.OnNiceStartRecordPossible += handler;
            phone.MakeCall("0612345678");
            // The remote answer happens while subscribed and yields the single status 1; clearing
            // comes after removal, so anything raised then is not counted.
            server.AgentPhone.RemoteAnswer();
            recorder.OnNiceStartRecordPossible -= handler;
            phone.ClearConnection();

            Assert.Equal(new[] { 1 }, possible);
        }
    }
}
