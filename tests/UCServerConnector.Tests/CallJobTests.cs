/*
 * Drives the phone-line and journal operations of logged-on User objects against the test server.
 * The results are checked both through the connector's return values and through the server's own
 * record of each user's calls, forwards and journal. Follow collects a user's line-change events
 * in a locked list, and Saw polls that list through Eventually, because the events arrive on
 * another thread. Each test creates fresh users, so calls from other tests cannot upset the Single
 * and Empty checks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>CTI lines on the stand-in's simulated lines, and the journal the calls leave.</summary>
    public class CallJobTests : JobTestBase
    {
        /// <summary>
        /// Subscribes before any call is made, so events raised earlier are not recorded; the lock
        /// is there because the handler adds on the event thread while Saw reads on the test
        /// thread.
        /// </summary>
        private static List<LineChangeArgs> Follow(User user)
        {
            var changes = new List<LineChangeArgs>();
            user.PhoneLines.LineChangedEvent += (o, e) => { lock (changes) changes.Add(e); };
            return changes;
        }

        private static bool Saw(List<LineChangeArgs> changes, string connection, E_CTI_CALLSTATE state)
        {
            // Matches on both connection ID and numeric call state, skips changes without CTI call
            // information, and returns false once Eventually's wait runs out.
            return Eventually(() => { lock (changes) return changes.Any(c => c.CtiCallInformation != null && c.CtiCallInformation.sConnectionID == connection && c.CtiCallInformation.lCallState == (long)state); });
        }

        [Fact]
        public void CallsAreMadeAnsweredHeldTransferredAndDropped()
        {
            UCUser ann = NewUser("ann"), ben = NewUser("ben"), cid = NewUser("cid");
            User annUser = LogOn(ann), benUser = LogOn(ben), cidUser = LogOn(cid);
            // The connector's own line list has exactly one entry, and its number is the line the
            // server assigned to the user.
            Assert.Equal(ann.Line, annUser.PhoneLines.GetOwnCtiPhoneLines().Single().sLinePhoneNumber);
            // Monitoring is started only on the two lines whose changes are followed; the
            // LastError text is shown if the start is refused.
            Assert.True(annUser.PhoneLines.MonitorStart(ann.Line), annUser.LastError?.sError);
            Assert.True(benUser.PhoneLines.MonitorStart(ben.Line));
            var annChanges = Follow(annUser);
            var benChanges = Follow(benUser);

            // Make, answer, hold, retrieve, digits.
            Assert.True(annUser.PhoneLines.MakeCall(ann.Line, ben.Line, false, out string outgoing), annUser.LastError?.sError);
            // The caller's connection ID comes from MakeCall, but the callee's ID is read from the
            // server, where the offered call is the only one on that line.
            string offered = ben.Calls.Single().Id;
            Assert.True(Saw(benChanges, offered, E_CTI_CALLSTATE.callStateOffering));
            Assert.True(benUser.PhoneLines.AnswerCall(offered));
            // Answering on the callee's side must show up as a connected state on the caller's
            // connection.
            Assert.True(Saw(annChanges, outgoing, E_CTI_CALLSTATE.callStateConnected));
            Assert.True(annUser.PhoneLines.Hold(true, outgoing));
            Assert.True(Saw(annChanges, outgoing, E_CTI_CALLSTATE.callStateHold));
            // After retrieve and digits, the snapshot must again show a single call in the
            // connected state.
            Assert.True(annUser.PhoneLines.Hold(false, outgoing));
            Assert.True(annUser.PhoneLines.DialDigits(outgoing, "12#"));
            Assert.True(annUser.PhoneLines.GetCtiPhoneLineSnapshot(ann.Line, out CtiPhoneLineSnapshot snapshot));
            Assert.Equal((long)E_CTI_CALLSTATE.callStateConnected, snapshot.seqCalls.Single().lCallState);

            // Consultation and transfer: ben ends up talking to cid.
            Assert.True(annUser.PhoneLines.SetupConference(outgoing, cid.Line, false), annUser.LastError?.sError);
            // The consultation call is the caller's second call, told apart from the first by its
            // ID.
            string consult = ann.Calls.Single(c => c.Id != outgoing).Id;
            Assert.True(cidUser.PhoneLines.AnswerCall(cid.Calls.Single().Id));
            // Merging the two calls removes the caller from both; the original callee is left
            // talking to the third line, as its remote number shows.
            Assert.True(annUser.PhoneLines.Merge(outgoing, consult), annUser.LastError?.sError);
            Assert.Empty(ann.Calls);
            Assert.Equal(cid.Line, ben.Calls.Single().Remote);
            // Dropping on the callee's side must also end the third user's leg, so that user has
            // no call left.
            Assert.True(benUser.PhoneLines.DropCall(ben.Calls.Single().Id));
            Assert.Empty(cid.Calls);

            // An unknown connection is refused.
            Assert.False(annUser.PhoneLines.DropCall("no-such-call"));
            Assert.NotNull(annUser.LastError);
        }

        [Fact]
        public void RedirectPickupConferenceForwardingAndDoNotDisturb()
        {
            UCUser dan = NewUser("dan"), eli = NewUser("eli"), fay = NewUser("fay");
            User danUser = LogOn(dan), eliUser = LogOn(eli), fayUser = LogOn(fay);

            // Redirect an offered call, then pick it up from a third line.
            Assert.True(danUser.PhoneLines.MakeCall(dan.Line, eli.Line, false, out string call));
            // Redirecting the offered call moves it from the second user's line to the third, so
            // the second line has no call afterwards.
            Assert.True(eliUser.PhoneLines.RedirectCall(eli.ContactId, eli.Calls.Single().Id, fay.Line, false), eliUser.LastError?.sError);
            Assert.Empty(eli.Calls);
            // The second user monitors the third line before picking up the call that is ringing
            // there.
            Assert.True(eliUser.PhoneLines.MonitorStart(fay.Line));
            // The pickup brings the call to the second user's own line, where it is connected.
            Assert.True(eliUser.PhoneLines.PickupCall(fay.Calls.Single().Id, eli.Line, eli.ContactId, false), eliUser.LastError?.sError);
            Assert.Equal((long)E_CTI_CALLSTATE.callStateConnected, eli.Calls.Single().State);

            // Three-way conference.
            Assert.True(eliUser.PhoneLines.SetupConference(eli.Calls.Single().Id, fay.Line, false));
            Assert.True(fayUser.PhoneLines.AnswerCall(fay.Calls.Single().Id));
            // The two calls now on the line, the picked-up one and the consultation, are joined,
            // and every call on the line must then be in the conferenced state.
            Assert.True(eliUser.PhoneLines.Conference(eli.Calls[0].Id, eli.Calls[1].Id), eliUser.LastError?.sError);
            Assert.All(eli.Calls, c => Assert.Equal((long)E_CTI_CALLSTATE.callStateConferenced, c.State));
            // ToList copies the list because each drop changes the server's call list during the
            // loop.
            foreach (var c in eli.Calls.ToList()) Assert.True(eliUser.PhoneLines.DropCall(c.Id));

            // Forwarding and do-not-disturb on the line.
            Assert.True(fayUser.PhoneLines.ForwardCall(fay.Line, dan.Line), fayUser.LastError?.sError);
            Assert.Equal(dan.Line, fay.Forwards.Single().u8sDestination.mValue);
            Assert.True(eliUser.PhoneLines.MakeCall(eli.Line, fay.Line, false, out _));
            Assert.Single(dan.Calls);
            Assert.True(danUser.PhoneLines.DropCall(dan.Calls.Single().Id));
            Assert.True(fayUser.PhoneLines.RemoveForward(fay.Line));
            Assert.Empty(fay.Forwards);
            // With do-not-disturb set, a new call to that line ends in the busy state, while
            // MakeCall itself still succeeds.
            Assert.True(fayUser.PhoneLines.SetDoNotDisturb(fay.Line, true));
            Assert.True(eliUser.PhoneLines.MakeCall(eli.Line, fay.Line, false, out string busy));
            Assert.Equal((long)E_CTI_CALLSTATE.callStateBusy, eli.Calls.Single().State);
            Assert.True(eliUser.PhoneLines.DropCall(busy));
        }

        [Fact]
        public void JournalHoldsTheMissedCallWithMemoSubjectAndReadFlag()
        {
            UCUser gus = NewUser("gus"), hal = NewUser("hal");
            User gusUser = LogOn(gus), halUser = LogOn(hal);
            // The call is dropped before anyone answers, so it becomes an inbound missed entry in
            // the callee's journal.
            Assert.True(gusUser.PhoneLines.MakeCall(gus.Line, hal.Line, false, out string call));
            Assert.True(gusUser.PhoneLines.DropCall(call));

            // The PBX call counter is 1 for the one unanswered call.
            Assert.True(halUser.Journal.GetMissedCalls(7, true, out var counters), halUser.LastError?.sError);
            Assert.Equal(1, counters[E_JOURNAL_COUNTER_TYPES.PBXCalls]);
            Assert.True(halUser.Journal.GetEntriesCount(new NetDatabaseJournalFindOptions(), out long count));
            Assert.Equal(1, count);
            Assert.True(halUser.Journal.GetEntries(new NetDatabaseJournalFindExtendedOptions(), out var entries));
            NetDatabaseJournal missed = entries.Single();
            Assert.Equal(gus.Line, missed.sRemoteNumberSC);
            Assert.Equal((long)E_JOURNAL_ORIGIN.INBOUND, missed.lOrigin);

            Assert.True(halUser.Journal.UpdateMemo(missed, "call back"));
            Assert.True(halUser.Journal.UpdateSubject(missed, "offer"));
            // Once the entry is marked read, the missed-call counter for PBX calls falls from 1 to
            // 0.
            Assert.True(halUser.Journal.UpdateReadFlag(missed, true));
            Assert.True(halUser.Journal.GetEntry(missed.sConnectionID, out NetDatabaseJournal read));
            Assert.Equal("call back", read.sMemo);
            Assert.Equal("offer", read.sSubject);
            Assert.Equal(1, read.lReadFlag);
            Assert.True(halUser.Journal.GetMissedCalls(7, true, out counters));
            Assert.Equal(0, counters[E_JOURNAL_COUNTER_TYPES.PBXCalls]);

            // After the entry is deleted, the callee's journal count is 0.
            Assert.True(halUser.Journal.DeleteEntry(read));
            Assert.True(halUser.Journal.GetEntriesCount(new NetDatabaseJournalFindOptions(), out count));
            Assert.Equal(0, count);
            // Marking all entries read on the caller's side sets the read flag of the caller's own
            // journal entry for the call to 1 on the server.
            Assert.True(gusUser.Journal.MarkAllEntriesAsRead());
            Assert.Equal(1, gus.Journal.Single().iReadFlag.mValue);
        }

        [Fact]
        public void MissedCallCountFollowsTheJournalEvents()
        {
            UCUser ivo = NewUser("ivo"), jay = NewUser("jay");
            User ivoUser = LogOn(ivo), jayUser = LogOn(jay);
            // The count starts at 0 for a fresh user and rises to 1 only after the journal event
            // for the dropped call arrives, hence the poll.
            Assert.Equal(0, jayUser.Journal.GetCountMissingIncomingCalls(false));

            Assert.True(ivoUser.PhoneLines.MakeCall(ivo.Line, jay.Line, false, out string call));
            Assert.True(ivoUser.PhoneLines.DropCall(call));
            Assert.True(Eventually(() => jayUser.Journal.GetCountMissingIncomingCalls(false) == 1));
        }
    }
}
