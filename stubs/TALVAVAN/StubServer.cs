// Stand-in for the automation server of the agent desktop behind the TALVAVAN interop (its application
// object, agent phone, call history and voice recorder), which can't be had here. It keeps its agents,
// calls and history in memory and raises each object's events through the interop's own
// *_EventProvider and *_SinkHelper classes. There is no CTI server, DDE or recorder behind it.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;

namespace TALVAVAN.Stub
{
    public class StubServer
    {
        readonly Dictionary<string, Tuple<string, string>> agents = new Dictionary<string, Tuple<string, string>>();

        // device: the extension of the agent's phone.
        public StubServer(string device)
        {
            Application = new StubOleServ();
            Historic = new StubHistoric();
            NiceRecorder = new StubNiceRecorder();
            AgentPhone = new StubAgentPhone(this, device);
        }

        public StubOleServ Application { get; }

        public StubAgentPhone AgentPhone { get; }

        public StubHistoric Historic { get; }

        public StubNiceRecorder NiceRecorder { get; }

        // The server's agent table.
        public void AddAgent(string agent, string team, string password)
        {
            agents[agent] = Tuple.Create(team, password);
        }

        internal bool IsAgent(string agent, string team, string password)
        {
            Tuple<string, string> known;
            return agent != null && agents.TryGetValue(agent, out known) && known.Item1 == team && known.Item2 == password;
        }
    }

    public class StubOleServ : ComStandIns.ConnectionPointContainer, TALVAVANOleServ
    {
        internal StubOleServ() : base(typeof(ICCAOleServEvents))
        {
        }

        // What the server does when its link to the phone and statistics servers changes (ServerStatus bits).
        public void ServersStatusChanged(short status)
        {
            Raise<ICCAOleServEvents>(s => s.OnServersStatus(status));
        }

        public void Quit()
        {
            Raise<ICCAOleServEvents>(s => s.OnQuit());
        }

        public bool XShell(string AppName, string CmdLine)
        {
            try
            {
                Process.Start(AppName, CmdLine);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        // No DDE here: no conversation can be opened.
        public int XDDEInitiate(string AppName, string Topic)
        {
            return 0;
        }

        public bool XDDETerminate(int HConv)
        {
            return false;
        }

        public bool XDDEExecute(int HConv, string ExecCmd)
        {
            return false;
        }

        public bool XDDEPoke(int HConv, string Item, string Data)
        {
            return false;
        }

        public string XDDERequest(int HConv, string Item)
        {
            return null;
        }

        // OnXDelay(DelayID) follows after Seconds.
        public bool XDelay(short Seconds, short DelayID)
        {
            if (Seconds < 0)
                return false;
            Timer timer = null;
            timer = new Timer(_ =>
            {
                timer.Dispose();
                Raise<ICCAOleServEvents>(s => s.OnXDelay(DelayID));
            }, null, Seconds * 1000, Timeout.Infinite);
            return true;
        }

        public bool Trace(string Text, object Data)
        {
            System.Diagnostics.Trace.WriteLine(Text + " " + Data);
            return true;
        }

        // The stand-in does not set the machine's clock.
        public bool SetDateAndTime(string DateAndTime)
        {
            return false;
        }

        public event ICCAOleServEvents_OnQuitEventHandler OnQuit { add { Events<ICCAOleServEvents_Event>().OnQuit += value; } remove { Unsubscribe(() => Events<ICCAOleServEvents_Event>().OnQuit -= value); } }
        public event ICCAOleServEvents_OnVisibleEventHandler OnVisible { add { Events<ICCAOleServEvents_Event>().OnVisible += value; } remove { Unsubscribe(() => Events<ICCAOleServEvents_Event>().OnVisible -= value); } }
        public event ICCAOleServEvents_OnServersStatusEventHandler OnServersStatus { add { Events<ICCAOleServEvents_Event>().OnServersStatus += value; } remove { Unsubscribe(() => Events<ICCAOleServEvents_Event>().OnServersStatus -= value); } }
        public event ICCAOleServEvents_OnXDelayEventHandler OnXDelay { add { Events<ICCAOleServEvents_Event>().OnXDelay += value; } remove { Unsubscribe(() => Events<ICCAOleServEvents_Event>().OnXDelay -= value); } }
    }
}
