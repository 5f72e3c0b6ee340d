// A caller of the SelneNo interop: takes the application object from the stand-in server, subscribes
// to its events, logs on, makes a call and prints each event as it arrives.
// Usage: SelneNo.Example.exe [server] [port] [user] [password] [number]
using System;
using System.Linq;
using SelneNo;
using SelneNo.Stub;

static class Program
{
    /// <summary>
    /// The steps run in order: read the arguments, register the event handlers, connect, run one
    /// call and then dispose. A failed log-on returns before any line is touched.
    /// </summary>
    static void Main(string[] args)
    {
        // Arguments are positional, so a port can only be given together with a server. int.Parse
        // throws FormatException when the port is not a number.
        string server = args.Length > 0 ? args[0] : "localhost";
        int port = args.Length > 1 ? int.Parse(args[1]) : 5060;
        string user = args.Length > 2 ? args[2] : "agent";
        string password = args.Length > 3 ? args[3] : "secret";
        string number = args.Length > 4 ? args[4] : "2001";

        // Only the user "agent" with password "secret" is registered, which matches the default
        // arguments.
        var stand_in = new StubApplication();
        stand_in.AddUser("agent", "secret");
        Application app = stand_in;

        // The handlers are attached before Connect so that events raised while logging on and
        // calling are printed.
        app.OnCallDialing += call => Print("OnCallDialing", call);
        app.OnCallRingback += call => Print("OnCallRingback", call);
        app.OnCallConnected += call => Print("OnCallConnected", call);
        app.OnCallBusy += call => Print("OnCallBusy", call);
        app.OnCallOffering += call => Print("OnCallOffering", call);
        app.OnCallHold += call => Print("OnCallHold", call);
        app.OnCallConferenced += call => Print("OnCallConferenced", call);
        app.OnRemotePartyChanged += call => Print("OnRemotePartyChanged", call);
        app.OnCallDisconnected += call => Print("OnCallDisconnected", call);
        app.OnCallDestroyed += call => Print("OnCallDestroyed", call);
        // This event carries no data, so the handler fetches the message itself with
        // GetNextUserMessage.
        app.OnNewUserMessage += () => Print("OnNewUserMessage", app.GetNextUserMessage());
        app.OnReconnect += () => Print("OnReconnect", null);
        app.OnDisconnect += () => Print("OnDisconnect", null);

        app.SetServer(server, port);
        app.SetLogin(user, password);
        // Only COMException is caught and treated as a refused log-on. Any other exception ends
        // the program unhandled.
        try
        {
            app.Connect();
        }
        catch (System.Runtime.InteropServices.COMException e)
        {
            Console.WriteLine("log-on of " + user + " at " + server + ":" + port + " refused: " + e.Message);
            return;
        }
        Console.WriteLine("logged on as " + user + " at " + server + ":" + port);

        // First throws InvalidOperationException when no lines exist. A line must be opened before
        // MakeCall is used on it.
        Line line = stand_in.Lines.Cast<Line>().First();
        line.Open();
        Call call = line.MakeCall(number);
        stand_in.RemoteAnswer(call);
        call.StartCallRecording();
        stand_in.PostUserMessage("call recorded");
        call.Hangup();
        // Dispose comes after Hangup so that the disconnect events of the call are still printed.
        app.Dispose();
    }

    static void Print(string name, object arg)
    {
        // A null argument prints only the event name. Otherwise the argument's ToString text
        // follows a colon.
        Console.WriteLine(name + (arg == null ? "" : ": " + arg));
    }
}
