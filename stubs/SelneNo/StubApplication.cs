// Stand-in for the COM server behind the SelneNo interop (the session, lines and calls of a softphone
// client), which can't be had here. It keeps its user table, lines and calls in memory and raises the
// _IApplicationEvents through the interop's own _IApplicationEvents_EventProvider and _SinkHelper.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace SelneNo.Stub
{
    public class StubApplication : ComStandIns.ConnectionPointContainer, Application
    {
        readonly Dictionary<string, string> accounts = new Dictionary<string, string>();
        readonly Queue<string> userMessages = new Queue<string>();
        readonly List<StubLine> lines;
        string server;
        int port;
        string user;
        string password;

        public StubApplication(int lineCount = 2) : base(typeof(_IApplicationEvents))
        {
            lines = Enumerable.Range(1, lineCount).Select(n => new StubLine(this)).ToList();
        }

        internal bool Connected { get; private set; }

        // The server's user table.
        public void AddUser(string userName, string password)
        {
            accounts[userName] = password;
        }

        public void SetServer(string ServerAddress, int ServerPort)
        {
            server = ServerAddress;
            port = ServerPort;
        }

        public void SetLogin(string UserName, string UserPasswd)
        {
            user = UserName;
            password = UserPasswd;
        }

        public void Connect()
        {
            if (Connected)
                throw Fail(Failures.E_ALREADYCONNECTED);
            if (string.IsNullOrEmpty(server) || port <= 0)
                throw Fail(Failures.E_CONNECTFAILED);
            string known;
            if (user == null || !accounts.TryGetValue(user, out known) || known != password)
                throw Fail(Failures.E_LOGINFAILED);
            Connected = true;
        }

        public void Dispose()
        {
            if (!Connected)
                return;
            foreach (StubLine line in lines)
                line.Close();
            Connected = false;
            Raise<_IApplicationEvents>(s => s.OnDisconnect());
        }

        public string GetNextUserMessage()
        {
            if (!Connected)
                throw Fail(Failures.E_NOTCONNECTED);
            return userMessages.Count > 0 ? userMessages.Dequeue() : "";
        }

        // The lines of the session; no member of the interop hands them out.
        public Lines Lines
        {
            get
            {
                if (!Connected)
                    throw Fail(Failures.E_NOTCONNECTED);
                return new StubCollection(lines.ToArray());
            }
        }

        // What the far end and the server do.
        public Call OfferCall(Line line, string fromNumber)
        {
            return ((StubLine)line).Offer(fromNumber);
        }

        public void RemoteAnswer(Call call)
        {
            ((StubCall)call).RemoteAnswer();
        }

        public void PostUserMessage(string text)
        {
            userMessages.Enqueue(text);
            Raise<_IApplicationEvents>(s => s.OnNewUserMessage());
        }

        internal static COMException Fail(Failures failure)
        {
            return new COMException(failure.ToString(), (int)failure);
        }

        internal void RaiseCallEvent(StubCall call)
        {
            switch (call.State)
            {
                case Callstate.csDialing: Raise<_IApplicationEvents>(s => s.OnCallDialing(call)); break;
                case Callstate.csBusy: Raise<_IApplicationEvents>(s => s.OnCallBusy(call)); break;
                case Callstate.csRingback: Raise<_IApplicationEvents>(s => s.OnCallRingback(call)); break;
                case Callstate.csOffering: Raise<_IApplicationEvents>(s => s.OnCallOffering(call)); break;
                case Callstate.csConnected: Raise<_IApplicationEvents>(s => s.OnCallConnected(call)); break;
                case Callstate.csHold: Raise<_IApplicationEvents>(s => s.OnCallHold(call)); break;
                case Callstate.csDisconnected: Raise<_IApplicationEvents>(s => s.OnCallDisconnected(call)); break;
                case Callstate.csDestroyed: Raise<_IApplicationEvents>(s => s.OnCallDestroyed(call)); break;
                case Callstate.csConferenced: Raise<_IApplicationEvents>(s => s.OnCallConferenced(call)); break;
            }
        }

        public event _IApplicationEvents_OnCallBusyEventHandler OnCallBusy { add { Events<_IApplicationEvents_Event>().OnCallBusy += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallBusy -= value); } }
        public event _IApplicationEvents_OnCallConnectedEventHandler OnCallConnected { add { Events<_IApplicationEvents_Event>().OnCallConnected += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallConnected -= value); } }
        public event _IApplicationEvents_OnCallDestroyedEventHandler OnCallDestroyed { add { Events<_IApplicationEvents_Event>().OnCallDestroyed += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallDestroyed -= value); } }
        public event _IApplicationEvents_OnCallDialingEventHandler OnCallDialing { add { Events<_IApplicationEvents_Event>().OnCallDialing += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallDialing -= value); } }
        public event _IApplicationEvents_OnCallDisconnectedEventHandler OnCallDisconnected { add { Events<_IApplicationEvents_Event>().OnCallDisconnected += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallDisconnected -= value); } }
        public event _IApplicationEvents_OnCallHoldEventHandler OnCallHold { add { Events<_IApplicationEvents_Event>().OnCallHold += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallHold -= value); } }
        public event _IApplicationEvents_OnCallOfferingEventHandler OnCallOffering { add { Events<_IApplicationEvents_Event>().OnCallOffering += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallOffering -= value); } }
        public event _IApplicationEvents_OnCallRingbackEventHandler OnCallRingback { add { Events<_IApplicationEvents_Event>().OnCallRingback += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallRingback -= value); } }
        public event _IApplicationEvents_OnRemotePartyChangedEventHandler OnRemotePartyChanged { add { Events<_IApplicationEvents_Event>().OnRemotePartyChanged += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnRemotePartyChanged -= value); } }
        public event _IApplicationEvents_OnNewUserMessageEventHandler OnNewUserMessage { add { Events<_IApplicationEvents_Event>().OnNewUserMessage += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnNewUserMessage -= value); } }
        public event _IApplicationEvents_OnCallConferencedEventHandler OnCallConferenced { add { Events<_IApplicationEvents_Event>().OnCallConferenced += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnCallConferenced -= value); } }
        public event _IApplicationEvents_OnReconnectEventHandler OnReconnect { add { Events<_IApplicationEvents_Event>().OnReconnect += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnReconnect -= value); } }
        public event _IApplicationEvents_OnDisconnectEventHandler OnDisconnect { add { Events<_IApplicationEvents_Event>().OnDisconnect += value; } remove { Unsubscribe(() => Events<_IApplicationEvents_Event>().OnDisconnect -= value); } }
    }

    // The lines of the session or the calls of a line, as they were when asked for.
    public class StubCollection : Lines, Calls
    {
        readonly object[] items;

        internal StubCollection(object[] items)
        {
            this.items = items;
        }

        public IEnumerator GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }

    public class StubLine : Line
    {
        internal readonly StubApplication App;
        readonly List<StubCall> calls = new List<StubCall>();
        bool open;

        internal StubLine(StubApplication app)
        {
            App = app;
        }

        public Calls Calls
        {
            get { return new StubCollection(calls.ToArray()); }
        }

        public void Open()
        {
            if (!App.Connected)
                throw StubApplication.Fail(Failures.E_NOTCONNECTED);
            open = true;
        }

        public void Close()
        {
            foreach (StubCall call in calls.ToArray())
                call.End();
            open = false;
        }

        public Call MakeCall(string ToNumber)
        {
            CheckOpen();
            HoldActive(null);
            var call = new StubCall(this, ToNumber);
            calls.Add(call);
            call.Set(Callstate.csDialing);
            call.Set(Callstate.csRingback);
            return call;
        }

        public void SwapHold()
        {
            CheckOpen();
            StubCall held = calls.FirstOrDefault(c => c.State == Callstate.csHold);
            if (held == null)
                throw StubApplication.Fail(Failures.E_INVALIDCALLSTATE);
            HoldActive(held);
            held.Set(Callstate.csConnected);
        }

        public void MergeCalls()
        {
            CheckOpen();
            var parties = calls.Where(c => c.State == Callstate.csConnected || c.State == Callstate.csHold).ToList();
            if (parties.Count < 2)
                throw StubApplication.Fail(Failures.E_INVALIDCALLSTATE);
            foreach (StubCall call in parties)
                call.Set(Callstate.csConferenced);
        }

        public void SendMessage(string bstrMessage)
        {
            CheckOpen();
        }

        internal StubCall Offer(string fromNumber)
        {
            CheckOpen();
            var call = new StubCall(this, fromNumber);
            calls.Add(call);
            call.Set(Callstate.csOffering);
            return call;
        }

        internal IEnumerable<StubCall> Others(StubCall call)
        {
            return calls.Where(c => c != call);
        }

        internal void HoldActive(StubCall except)
        {
            foreach (StubCall call in Others(except).Where(c => c.State == Callstate.csConnected).ToList())
                call.Set(Callstate.csHold);
        }

        internal void Remove(StubCall call)
        {
            calls.Remove(call);
        }

        void CheckOpen()
        {
            if (!App.Connected)
                throw StubApplication.Fail(Failures.E_NOTCONNECTED);
            if (!open)
                throw StubApplication.Fail(Failures.E_LINENOTOPEN);
        }
    }

    public class StubCall : Call
    {
        readonly StubLine line;

        internal StubCall(StubLine line, string number)
        {
            this.line = line;
            Number = number;
        }

        public string Number { get; }

        public Callstate State { get; private set; }

        public bool Recording { get; private set; }

        public override string ToString()
        {
            return Number + " (" + State + ")";
        }

        public void Answer()
        {
            Require(Callstate.csOffering);
            line.HoldActive(this);
            Set(Callstate.csConnected);
        }

        public void Hangup()
        {
            Require(Callstate.csDialing, Callstate.csRingback, Callstate.csBusy, Callstate.csOffering, Callstate.csConnected, Callstate.csHold, Callstate.csConferenced);
            End();
        }

        public void MergeCall()
        {
            Require(Callstate.csConnected, Callstate.csHold);
            var partners = line.Others(this).Where(c => c.State == Callstate.csConnected || c.State == Callstate.csHold || c.State == Callstate.csConferenced).ToList();
            if (partners.Count == 0)
                throw StubApplication.Fail(Failures.E_INVALIDCALLSTATE);
            foreach (StubCall call in partners.Where(c => c.State != Callstate.csConferenced).Concat(new[] { this }))
                call.Set(Callstate.csConferenced);
        }

        // The offered call goes on to ToNumber and leaves this client.
        public void RedirectTo(string ToNumber)
        {
            Require(Callstate.csOffering);
            End();
        }

        public void Unhold()
        {
            Require(Callstate.csHold);
            line.HoldActive(this);
            Set(Callstate.csConnected);
        }

        public void StartCallRecording()
        {
            Require(Callstate.csConnected, Callstate.csConferenced);
            Recording = true;
        }

        internal void RemoteAnswer()
        {
            Require(Callstate.csDialing, Callstate.csRingback);
            Set(Callstate.csConnected);
        }

        internal void End()
        {
            Set(Callstate.csDisconnected);
            line.Remove(this);
            Set(Callstate.csDestroyed);
        }

        internal void Set(Callstate state)
        {
            State = state;
            line.App.RaiseCallEvent(this);
        }

        void Require(params Callstate[] states)
        {
            if (!states.Contains(State))
                throw StubApplication.Fail(Failures.E_INVALIDCALLSTATE);
        }
    }
}
