/*
 * Checks how subscriptions to the Application events behave. Each test adds and removes delegates
 * with += and -=, then has the StubApplication raise calls or user messages, and records which
 * handlers ran. The constructor gives every test a connected application with one open line, so
 * OfferCall and MakeCall have a line to act on.
 */
using System.Collections.Generic;
using System.Linq;
using SelneNo;
using SelneNo.Stub;
using Xunit;

namespace SelneNo.Tests
{
    // Events reach a caller through _IApplicationEvents_EventProvider, which advises one
    // _IApplicationEvents_SinkHelper per handler on the server's connection point.
    public class EventProviderTests
    {
        readonly StubApplication server = new StubApplication();
        readonly Application app;
        readonly Line line;

        public EventProviderTests()
        {
            server.AddUser("agent", "secret");
            // The tests subscribe through the Application type, not through StubApplication, so
            // each += and -= uses the interface's event accessors.
            app = server;
            app.SetServer("localhost", 5060);
            app.SetLogin("agent", "secret");
            app.Connect();
            // Lines is read as a non-generic collection; First throws if the stub has no line,
            // which would fail every test in the constructor.
            line = server.Lines.Cast<Line>().First();
            line.Open();
        }

        [Fact]
        public void OfferedCallReachesHandlerUntilItIsRemoved()
        {
            var offered = new List<object>();
            _IApplicationEvents_OnCallOfferingEventHandler handler = call => offered.Add(call);

            app.OnCallOffering += handler;
            Call first = server.OfferCall(line, "555");
            // The handler is removed between the two offers, so the second offered call must not
            // reach the list and only the first call is expected.
            app.OnCallOffering -= handler;
            server.OfferCall(line, "556");

            Assert.Equal(new object[] { first }, offered);
        }

        [Fact]
        public void RemovingOneHandlerLeavesTheOthersSubscribed()
        {
            var seen = new List<string>();
            _IApplicationEvents_OnCallDialingEventHandler dialing = call => seen.Add("dialing");
            _IApplicationEvents_OnCallDestroyedEventHandler destroyed = call => seen.Add("destroyed");
            app.OnCallDialing += dialing;
            app.OnCallDestroyed += destroyed;

            app.OnCallDialing -= dialing;
            // Making a call and hanging it up raises both dialing and destroyed, but only the
            // destroyed handler is still subscribed, so the list holds the single entry
            // "destroyed".
            line.MakeCall("2001").Hangup();

            Assert.Equal(new[] { "destroyed" }, seen);
        }

        [Fact]
        public void HandlerAddedTwiceNeedsTwoRemovalsAndCanBeAddedAgain()
        {
            int messages = 0;
            _IApplicationEvents_OnNewUserMessageEventHandler handler = () => messages++;

            // The counts trace each subscription: two subscriptions give 2 for the first message,
            // one removal adds 1 (total 3), the second removal adds nothing (still 3), and
            // subscribing again adds 1 (total 4).
            app.OnNewUserMessage += handler;
            app.OnNewUserMessage += handler;
            server.PostUserMessage("one");
            Assert.Equal(2, messages);

            app.OnNewUserMessage -= handler;
            server.PostUserMessage("two");
            Assert.Equal(3, messages);

            app.OnNewUserMessage -= handler;
            server.PostUserMessage("three");
            Assert.Equal(3, messages);

            app.OnNewUserMessage += handler;
            server.PostUserMessage("four");
            Assert.Equal(4, messages);
        }
    }
}
