// A caller of the TALVAVAN interop: takes the application object and the agent phone from the stand-in
// server, subscribes to their events, logs the agent on, makes a call, answers an incoming one and prints each
// event as it arrives.
// Usage: TALVAVAN.Example.exe [agent] [team] [password] [number]
using System;
using System.Threading;
using TALVAVAN;
using TALVAVAN.Stub;

static class Program
{
    /// <summary>
    /// The steps run in order: report the servers as OK, log the agent on, place and record an
    /// outgoing call, answer an incoming one, log off, then wait up to five seconds for the XDelay
    /// event before calling Quit. A refused log-on ends the program early.
    /// </summary>
    static void Main(string[] args)
    {
        // Arguments are positional, and the defaults match the agent, team and password registered
        // just below.
        string agent = args.Length > 0 ? args[0] : "4711";
        string team = args.Length > 1 ? args[1] : "SUPPORT";
        string password = args.Length > 2 ? args[2] : "secret";
        string number = args.Length > 3 ? args[3] : "0612345678";

        var server = new StubServer("2001");
        server.AddAgent("4711", "SUPPORT", "secret");

        TALVAVANOleServ app = server.Application;
        // This starts unsignaled and is set by the OnXDelay handler, so the wait at the end
        // returns as soon as that event arrives.
        var delayed = new ManualResetEvent(false);
        // The raw status is cast to ServerStatus, so it prints as the names of its set flags.
        app.OnServersStatus += status => Print("OnServersStatus " + (ServerStatus)status);
        app.OnVisible += windows => Print("OnVisible " + windows);
        app.OnXDelay += id => { Print("OnXDelay " + id); delayed.Set(); };
        app.OnQuit += () => Print("OnQuit");

        AgentPhone phone = server.AgentPhone;
        phone.OnLogon += () => Print("OnLogon");
        phone.OnLogoff += () => Print("OnLogoff");
        phone.OnReady += () => Print("OnReady");
        phone.OnNotReady += () => Print("OnNotReady");
        phone.OnWorkReady += () => Print("OnWorkReady");
        phone.OnWorkNotReady += () => Print("OnWorkNotReady");
        phone.OnServiceInitiated += () => Print("OnServiceInitiated");
        phone.OnOriginated += () => Print("OnOriginated");
        // These handlers read the device at index 0 when the event fires, so they show the state
        // at that moment.
        phone.OnDeliveredOut += () => Print("OnDeliveredOut " + phone.get_CalledDevice(0));
        phone.OnDeliveredIn += () => Print("OnDeliveredIn " + phone.get_CallingDevice(0));
        phone.OnEstablished += () => Print("OnEstablished " + phone.get_AnsweringDevice(0));
        phone.OnHeld += () => Print("OnHeld");
        phone.OnRetrieved += () => Print("OnRetrieved");
        phone.OnConferenced += () => Print("OnConferenced");
        phone.OnTransferred += () => Print("OnTransferred");
        phone.OnConnectionCleared += () => Print("OnConnectionCleared " + phone.get_ReleasingDevice(0));
        phone.OnDiverted += () => Print("OnDiverted");
        phone.OnFailed += () => Print("OnFailed");
        phone.OnNetworkReached += () => Print("OnNetworkReached");
        phone.OnQueued += () => Print("OnQueued");
        phone.OnBackInService += () => Print("OnBackInService");
        phone.OnOutOfService += () => Print("OnOutOfService");
        phone.OnMonitorStartAgent += () => Print("OnMonitorStartAgent");
        phone.OnMonitorStopAgent += () => Print("OnMonitorStopAgent");
        phone.OnMonitorEndedAgent += () => Print("OnMonitorEndedAgent");

        Historic historic = server.Historic;
        historic.OnHistoNewItem += item => Print("OnHistoNewItem " + item);
        NiceRecorder recorder = server.NiceRecorder;
        recorder.OnNiceStartRecordPossible += status => Print("OnNiceStartRecordPossible " + status);
        recorder.OnNiceStopRecordPossible += status => Print("OnNiceStopRecordPossible " + status);

        // The three OK flags are combined with | and cast to short, so the servers are reported as
        // running before log-on.
        server.Application.ServersStatusChanged((short)(ServerStatus.RALLAREX_PHONE_SERVER_OK | ServerStatus.RALLAREX_STATISTICS_SERVER_OK | ServerStatus.RALLAREX_OLE_SERVER_OK));
        // AgentLogon reports failure through a false result, not an exception, so a refusal ends
        // Main here.
        if (!phone.AgentLogon(agent, team, password))
        {
            Print("AgentLogon refused for agent " + agent + " in team " + team);
            return;
        }
        Print("AgentLogon True");
        Print("Ready " + phone.Ready(0));
        Print("MakeCall " + phone.MakeCall(number));
        // The remote side answers the outgoing call before recording is started and the connection
        // is cleared.
        server.AgentPhone.RemoteAnswer();
        Print("NiceStartRecord " + phone.NiceStartRecord("example"));
        Print("ClearConnection " + phone.ClearConnection());
        // An incoming call is offered only after the first call has been cleared, so AnswerCall
        // acts on it alone.
        server.AgentPhone.OfferCall("0698765432");
        Print("AnswerCall " + phone.AnswerCall());
        Print("ClearConnection " + phone.ClearConnection());
        Print("AgentLogoff " + phone.AgentLogoff(agent, team, password));
        Print("XDelay " + app.XDelay(1, 7));
        // WaitOne returns false after 5000 ms without the event. That result is ignored, so Quit
        // runs in either case.
        delayed.WaitOne(5000);
        app.Quit();
    }

    /// <summary>
    /// Each event and each result is written as one console line.
    /// </summary>
    static void Print(string text)
    {
        Console.WriteLine(text);
    }
}
