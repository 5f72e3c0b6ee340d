// Stand-in for the agent phone of the agent-desktop server behind the TALVAVAN interop (see StubServer.cs):
// first-party call control on one extension, with the per-connection properties kept for each call.
// Events go out through IAgentPhoneEvents_EventProvider and IAgentPhoneEvents_SinkHelper.
using System;
using System.Collections.Generic;
using System.Linq;

namespace TALVAVAN.Stub
{
    public class StubAgentPhone : ComStandIns.ConnectionPointContainer, AgentPhone
    {
        enum State { Alerting, Originated, Established, Held }

        sealed class Connection
        {
            public State State;
            public DateTime Started = DateTime.Now;
            public readonly Dictionary<string, object> Values = new Dictionary<string, object>();
        }

        readonly StubServer server;
        readonly string device;
        readonly List<Connection> connections = new List<Connection>();
        readonly Dictionary<Tuple<string, object>, object> agentValues = new Dictionary<Tuple<string, object>, object>();
        string agent;

        internal StubAgentPhone(StubServer server, string device) : base(typeof(IAgentPhoneEvents))
        {
            this.server = server;
            this.device = device;
        }

        internal bool HasEstablishedCall
        {
            get { return connections.Any(c => c.State == State.Established); }
        }

        // What the far end does.
        public void RemoteAnswer()
        {
            Connection c = Find(State.Originated) ?? throw new InvalidOperationException("No outgoing call rings.");
            c.Values["AnsweringDevice"] = c.Values["CalledDevice"];
            Establish(c);
        }

        // A call from Calling rings at this extension.
        public void OfferCall(string Calling)
        {
            Add(State.Alerting, Calling, device).Values["AlertingDevice"] = device;
            Raise<IAgentPhoneEvents>(s => s.OnDeliveredIn());
        }

        public bool AgentLogon(string Agent, string Team, string Password)
        {
            if (agent != null || !server.IsAgent(Agent, Team, Password))
                return false;
            agent = Agent;
            Raise<IAgentPhoneEvents>(s => s.OnLogon());
            return true;
        }

        public bool AgentLogoff(string Agent, string Team, string Password)
        {
            if (agent == null || agent != Agent || !server.IsAgent(Agent, Team, Password))
                return false;
            agent = null;
            Raise<IAgentPhoneEvents>(s => s.OnLogoff());
            return true;
        }

        public bool Ready(short Cause)
        {
            return AgentState(s => s.OnReady());
        }

        public bool NotReady(short Cause)
        {
            return AgentState(s => s.OnNotReady());
        }

        public bool WorkReady()
        {
            return AgentState(s => s.OnWorkReady());
        }

        public bool WorkNotReady()
        {
            return AgentState(s => s.OnWorkNotReady());
        }

        public bool MakeCall(string Called)
        {
            if (agent == null || connections.Any(c => c.State != State.Held))
                return false;
            Originate(Called, null);
            return true;
        }

        public bool ConsultationCall(string Called, string CorrelatorData)
        {
            Connection c = Find(State.Established);
            if (c == null || connections.Count > 1)
                return false;
            Hold(c);
            Originate(Called, CorrelatorData);
            return true;
        }

        public bool AnswerCall()
        {
            Connection c = Find(State.Alerting);
            if (c == null)
                return false;
            c.Values["AnsweringDevice"] = device;
            Establish(c);
            return true;
        }

        public bool HoldCall()
        {
            Connection c = Find(State.Established);
            if (c == null)
                return false;
            Hold(c);
            return true;
        }

        public bool RetrieveCall()
        {
            Connection c = Find(State.Held);
            if (c == null || HasEstablishedCall)
                return false;
            Retrieve(c);
            return true;
        }

        public bool AlternateCall()
        {
            Connection held = Find(State.Held), active = Find(State.Established);
            if (held == null || active == null)
                return false;
            Hold(active);
            Retrieve(held);
            return true;
        }

        public bool ReconnectCall()
        {
            Connection held = Find(State.Held), active = connections.FirstOrDefault(c => c.State != State.Held);
            if (held == null || active == null)
                return false;
            active.Values["ReleasingDevice"] = device;
            Clear(active);
            Retrieve(held);
            return true;
        }

        public bool ClearConnection()
        {
            Connection c = connections.LastOrDefault(x => x.State != State.Held) ?? connections.LastOrDefault();
            if (c == null)
                return false;
            c.Values["ReleasingDevice"] = device;
            Clear(c);
            return true;
        }

        public bool TransferCall()
        {
            Connection held = Find(State.Held), active = connections.FirstOrDefault(c => c.State != State.Held);
            if (held == null || active == null)
                return false;
            foreach (Connection c in new[] { held, active })
                c.Values["TransferringDevice"] = device;
            Raise<IAgentPhoneEvents>(s => s.OnTransferred());
            End(held);
            End(active);
            return true;
        }

        public bool ConferenceCall()
        {
            Connection held = Find(State.Held), active = Find(State.Established);
            if (held == null || active == null)
                return false;
            held.State = State.Established;
            foreach (Connection c in new[] { held, active })
                c.Values["ConferenceControllerDevice"] = device;
            Raise<IAgentPhoneEvents>(s => s.OnConferenced());
            return true;
        }

        public bool AssociateData(string CorrelatorData)
        {
            Connection c = connections.LastOrDefault();
            if (c == null)
                return false;
            c.Values["CorrelatorData"] = CorrelatorData;
            return true;
        }

        public bool NiceStartRecord(string Comment)
        {
            return server.NiceRecorder.NiceStartRecord(Comment);
        }

        public bool NiceStopRecord(string Comment)
        {
            return server.NiceRecorder.NiceStopRecord(Comment);
        }

        public string get_CallingDevice(short nConnection) { return Get<string>(nConnection, "CallingDevice"); }
        public void set_CallingDevice(short nConnection, string p1) { Set(nConnection, "CallingDevice", p1); }
        public string get_CalledDevice(short nConnection) { return Get<string>(nConnection, "CalledDevice"); }
        public void set_CalledDevice(short nConnection, string p1) { Set(nConnection, "CalledDevice", p1); }
        public string get_AlertingDevice(short nConnection) { return Get<string>(nConnection, "AlertingDevice"); }
        public void set_AlertingDevice(short nConnection, string p1) { Set(nConnection, "AlertingDevice", p1); }
        public string get_AnsweringDevice(short nConnection) { return Get<string>(nConnection, "AnsweringDevice"); }
        public void set_AnsweringDevice(short nConnection, string p1) { Set(nConnection, "AnsweringDevice", p1); }
        public string get_LastRedirectionDevice(short nConnection) { return Get<string>(nConnection, "LastRedirectionDevice"); }
        public void set_LastRedirectionDevice(short nConnection, string p1) { Set(nConnection, "LastRedirectionDevice", p1); }
        public string get_ReleasingDevice(short nConnection) { return Get<string>(nConnection, "ReleasingDevice"); }
        public void set_ReleasingDevice(short nConnection, string p1) { Set(nConnection, "ReleasingDevice", p1); }
        public string get_DivertingDevice(short nConnection) { return Get<string>(nConnection, "DivertingDevice"); }
        public void set_DivertingDevice(short nConnection, string p1) { Set(nConnection, "DivertingDevice", p1); }
        public string get_FailingDevice(short nConnection) { return Get<string>(nConnection, "FailingDevice"); }
        public void set_FailingDevice(short nConnection, string p1) { Set(nConnection, "FailingDevice", p1); }
        public string get_HoldingDevice(short nConnection) { return Get<string>(nConnection, "HoldingDevice"); }
        public void set_HoldingDevice(short nConnection, string p1) { Set(nConnection, "HoldingDevice", p1); }
        public string get_QueuedDevice(short nConnection) { return Get<string>(nConnection, "QueuedDevice"); }
        public void set_QueuedDevice(short nConnection, string p1) { Set(nConnection, "QueuedDevice", p1); }
        public string get_RetrievingDevice(short nConnection) { return Get<string>(nConnection, "RetrievingDevice"); }
        public void set_RetrievingDevice(short nConnection, string p1) { Set(nConnection, "RetrievingDevice", p1); }
        public string get_TransferringDevice(short nConnection) { return Get<string>(nConnection, "TransferringDevice"); }
        public void set_TransferringDevice(short nConnection, string p1) { Set(nConnection, "TransferringDevice", p1); }
        public string get_TransferredDevice(short nConnection) { return Get<string>(nConnection, "TransferredDevice"); }
        public void set_TransferredDevice(short nConnection, string p1) { Set(nConnection, "TransferredDevice", p1); }
        public string get_ConferenceControllerDevice(short nConnection) { return Get<string>(nConnection, "ConferenceControllerDevice"); }
        public void set_ConferenceControllerDevice(short nConnection, string p1) { Set(nConnection, "ConferenceControllerDevice", p1); }
        public string get_AddedPartyDevice(short nConnection) { return Get<string>(nConnection, "AddedPartyDevice"); }
        public void set_AddedPartyDevice(short nConnection, string p1) { Set(nConnection, "AddedPartyDevice", p1); }
        public string get_NewDestinationDevice(short nConnection) { return Get<string>(nConnection, "NewDestinationDevice"); }
        public void set_NewDestinationDevice(short nConnection, string p1) { Set(nConnection, "NewDestinationDevice", p1); }
        public string get_TrunkUsedDevice(short nConnection) { return Get<string>(nConnection, "TrunkUsedDevice"); }
        public void set_TrunkUsedDevice(short nConnection, string p1) { Set(nConnection, "TrunkUsedDevice", p1); }
        public string get_CorrelatorData(short nConnection) { return Get<string>(nConnection, "CorrelatorData"); }
        public void set_CorrelatorData(short nConnection, string p1) { Set(nConnection, "CorrelatorData", p1); }
        public string get_WithdrawCauseText(short key) { return AgentValue<string>("WithdrawCauseText", key); }
        public void set_WithdrawCauseText(short key, string p1) { agentValues[Tuple.Create("WithdrawCauseText", (object)key)] = p1; }
        public string get_AffectedTeamName(short key) { return AgentValue<string>("AffectedTeamName", key); }
        public void set_AffectedTeamName(short key, string p1) { agentValues[Tuple.Create("AffectedTeamName", (object)key)] = p1; }
        public string get_TeamNameByQMCDU(string key) { return AgentValue<string>("TeamNameByQMCDU", key); }
        public void set_TeamNameByQMCDU(string key, string p1) { agentValues[Tuple.Create("TeamNameByQMCDU", (object)key)] = p1; }
        public int get_EstimatedWaitingTime(short nConnection) { return Get<int>(nConnection, "EstimatedWaitingTime"); }
        public void set_EstimatedWaitingTime(short nConnection, int p1) { Set(nConnection, "EstimatedWaitingTime", p1); }
        public short get_PilotStatus(short nConnection) { return Get<short>(nConnection, "PilotStatus"); }
        public void set_PilotStatus(short nConnection, short p1) { Set(nConnection, "PilotStatus", p1); }
        public bool get_PossibleTransfert(short nConnection) { return Get<bool>(nConnection, "PossibleTransfert"); }
        public void set_PossibleTransfert(short nConnection, bool p1) { Set(nConnection, "PossibleTransfert", p1); }
        public bool get_WaitingQueueSaturation(short nConnection) { return Get<bool>(nConnection, "WaitingQueueSaturation"); }
        public void set_WaitingQueueSaturation(short nConnection, bool p1) { Set(nConnection, "WaitingQueueSaturation", p1); }

        public event IAgentPhoneEvents_OnConferencedEventHandler OnConferenced { add { Events<IAgentPhoneEvents_Event>().OnConferenced += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnConferenced -= value); } }
        public event IAgentPhoneEvents_OnConnectionClearedEventHandler OnConnectionCleared { add { Events<IAgentPhoneEvents_Event>().OnConnectionCleared += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnConnectionCleared -= value); } }
        public event IAgentPhoneEvents_OnDeliveredOutEventHandler OnDeliveredOut { add { Events<IAgentPhoneEvents_Event>().OnDeliveredOut += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnDeliveredOut -= value); } }
        public event IAgentPhoneEvents_OnDeliveredInEventHandler OnDeliveredIn { add { Events<IAgentPhoneEvents_Event>().OnDeliveredIn += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnDeliveredIn -= value); } }
        public event IAgentPhoneEvents_OnDivertedEventHandler OnDiverted { add { Events<IAgentPhoneEvents_Event>().OnDiverted += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnDiverted -= value); } }
        public event IAgentPhoneEvents_OnEstablishedEventHandler OnEstablished { add { Events<IAgentPhoneEvents_Event>().OnEstablished += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnEstablished -= value); } }
        public event IAgentPhoneEvents_OnFailedEventHandler OnFailed { add { Events<IAgentPhoneEvents_Event>().OnFailed += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnFailed -= value); } }
        public event IAgentPhoneEvents_OnHeldEventHandler OnHeld { add { Events<IAgentPhoneEvents_Event>().OnHeld += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnHeld -= value); } }
        public event IAgentPhoneEvents_OnNetworkReachedEventHandler OnNetworkReached { add { Events<IAgentPhoneEvents_Event>().OnNetworkReached += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnNetworkReached -= value); } }
        public event IAgentPhoneEvents_OnOriginatedEventHandler OnOriginated { add { Events<IAgentPhoneEvents_Event>().OnOriginated += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnOriginated -= value); } }
        public event IAgentPhoneEvents_OnQueuedEventHandler OnQueued { add { Events<IAgentPhoneEvents_Event>().OnQueued += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnQueued -= value); } }
        public event IAgentPhoneEvents_OnRetrievedEventHandler OnRetrieved { add { Events<IAgentPhoneEvents_Event>().OnRetrieved += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnRetrieved -= value); } }
        public event IAgentPhoneEvents_OnServiceInitiatedEventHandler OnServiceInitiated { add { Events<IAgentPhoneEvents_Event>().OnServiceInitiated += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnServiceInitiated -= value); } }
        public event IAgentPhoneEvents_OnTransferredEventHandler OnTransferred { add { Events<IAgentPhoneEvents_Event>().OnTransferred += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnTransferred -= value); } }
        public event IAgentPhoneEvents_OnLogonEventHandler OnLogon { add { Events<IAgentPhoneEvents_Event>().OnLogon += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnLogon -= value); } }
        public event IAgentPhoneEvents_OnLogoffEventHandler OnLogoff { add { Events<IAgentPhoneEvents_Event>().OnLogoff += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnLogoff -= value); } }
        public event IAgentPhoneEvents_OnNotReadyEventHandler OnNotReady { add { Events<IAgentPhoneEvents_Event>().OnNotReady += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnNotReady -= value); } }
        public event IAgentPhoneEvents_OnReadyEventHandler OnReady { add { Events<IAgentPhoneEvents_Event>().OnReady += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnReady -= value); } }
        public event IAgentPhoneEvents_OnWorkNotReadyEventHandler OnWorkNotReady { add { Events<IAgentPhoneEvents_Event>().OnWorkNotReady += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnWorkNotReady -= value); } }
        public event IAgentPhoneEvents_OnWorkReadyEventHandler OnWorkReady { add { Events<IAgentPhoneEvents_Event>().OnWorkReady += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnWorkReady -= value); } }
        public event IAgentPhoneEvents_OnBackInServiceEventHandler OnBackInService { add { Events<IAgentPhoneEvents_Event>().OnBackInService += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnBackInService -= value); } }
        public event IAgentPhoneEvents_OnOutOfServiceEventHandler OnOutOfService { add { Events<IAgentPhoneEvents_Event>().OnOutOfService += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnOutOfService -= value); } }
        public event IAgentPhoneEvents_OnMonitorStartAgentEventHandler OnMonitorStartAgent { add { Events<IAgentPhoneEvents_Event>().OnMonitorStartAgent += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnMonitorStartAgent -= value); } }
        public event IAgentPhoneEvents_OnMonitorStopAgentEventHandler OnMonitorStopAgent { add { Events<IAgentPhoneEvents_Event>().OnMonitorStopAgent += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnMonitorStopAgent -= value); } }
        public event IAgentPhoneEvents_OnMonitorEndedAgentEventHandler OnMonitorEndedAgent { add { Events<IAgentPhoneEvents_Event>().OnMonitorEndedAgent += value; } remove { Unsubscribe(() => Events<IAgentPhoneEvents_Event>().OnMonitorEndedAgent -= value); } }

        bool AgentState(Action<IAgentPhoneEvents> raise)
        {
            if (agent == null)
                return false;
            Raise(raise);
            return true;
        }

        Connection Find(State state)
        {
            return connections.FirstOrDefault(c => c.State == state);
        }

        Connection Add(State state, string calling, string called)
        {
            var c = new Connection { State = state };
            c.Values["CallingDevice"] = calling;
            c.Values["CalledDevice"] = called;
            connections.Add(c);
            return c;
        }

        void Originate(string called, string correlatorData)
        {
            Connection c = Add(State.Originated, device, called);
            c.Values["CorrelatorData"] = correlatorData;
            Raise<IAgentPhoneEvents>(s => s.OnServiceInitiated());
            Raise<IAgentPhoneEvents>(s => s.OnOriginated());
            Raise<IAgentPhoneEvents>(s => s.OnDeliveredOut());
        }

        void Establish(Connection c)
        {
            c.State = State.Established;
            Raise<IAgentPhoneEvents>(s => s.OnEstablished());
            server.NiceRecorder.CallsChanged(HasEstablishedCall);
        }

        void Hold(Connection c)
        {
            c.State = State.Held;
            c.Values["HoldingDevice"] = device;
            Raise<IAgentPhoneEvents>(s => s.OnHeld());
            server.NiceRecorder.CallsChanged(HasEstablishedCall);
        }

        void Retrieve(Connection c)
        {
            c.State = State.Established;
            c.Values["RetrievingDevice"] = device;
            Raise<IAgentPhoneEvents>(s => s.OnRetrieved());
            server.NiceRecorder.CallsChanged(HasEstablishedCall);
        }

        // The event is raised while the connection's properties can still be read.
        void Clear(Connection c)
        {
            Raise<IAgentPhoneEvents>(s => s.OnConnectionCleared());
            End(c);
        }

        void End(Connection c)
        {
            connections.Remove(c);
            server.Historic.Add(c.Values["CallingDevice"] as string, c.Values["CalledDevice"] as string, c.Started);
            server.NiceRecorder.CallsChanged(HasEstablishedCall);
        }

        T Get<T>(short nConnection, string name)
        {
            object value;
            if (nConnection < 0 || nConnection >= connections.Count || !connections[nConnection].Values.TryGetValue(name, out value) || value == null)
                return default(T);
            return (T)value;
        }

        void Set(short nConnection, string name, object value)
        {
            if (nConnection >= 0 && nConnection < connections.Count)
                connections[nConnection].Values[name] = value;
        }

        T AgentValue<T>(string name, object key)
        {
            object value;
            return agentValues.TryGetValue(Tuple.Create(name, key), out value) ? (T)value : default(T);
        }
    }
}
