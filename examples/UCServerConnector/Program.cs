// Example caller of UCServerConnector: locates the UC server, logs users on through User.Login and
// runs each job once. Start the UC server stand-in first (stubs/UCServer: UCServer.exe 7222 7253).
// Usage: UCServerConnector.Example.exe [host[:port]]   (without it: SrvLocator.conf, else DNS SRV)
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Text;
using UCServerConnector;
using UCServerConnector.Model;

/// <summary>
/// Runs a fixed sequence of jobs against one UC server and reports each on its own console line.
/// Main first sets the shared s_Host and s_Port, from the argument or from a DNS lookup, and every
/// log-on and job after that uses them. Each step runs through Job, which turns the step's result
/// or exception into a printed line and adds any failure to s_Failed. Later steps depend on earlier
/// ones: the two users' sessions, their contact ids and the call id held in `call` are shared
/// through closures. The process exit code is 0 only when no job failed.
/// </summary>
internal static class Program
{
    /// <summary>
    /// No default; Main sets it before the first log-on, or returns 1 first if no server is found.
    /// </summary>
    private static string s_Host;
    /// <summary>
    /// Kept when the argument gives no ":port"; the DNS route always overwrites it.
    /// </summary>
    private static int s_Port = 7222;
    /// <summary>
    /// A count of failed jobs; a non-zero value after the two log-ons makes Main stop with exit
    /// code 1.
    /// </summary>
    private static int s_Failed;

    /// <summary>
    /// Prints the name padded to 28 characters, then "ok" or "FAILED" for a bool result, or else
    /// the result itself; user may be null, and then no server error is appended.
    /// </summary>
    private static void Job(string name, User user, Func<object> run)
    {
        object result = null;
        // An exception is not rethrown; its message becomes the result, so it is printed but
        // counted as a failure only when it starts with "!".
        try { result = run(); } catch (Exception e) { result = e.Message; }
        // Only a bool false makes ok false; strings, numbers and null all pass this test.
        bool ok = !(result is bool) || (bool)result;
        // && binds tighter than ||, so a job fails on false or on a string starting with "!". For
        // example, "!failed" counts and is printed as it is, while "3 entries" passes.
        if (!ok || result is string && ((string)result).StartsWith("!")) s_Failed++;
        // The LastError suffix appears only on a failed job whose user is given and has a
        // LastError set.
        Console.WriteLine("{0,-28} {1}{2}", name, result is bool ? (ok ? "ok" : "FAILED") : result,
            ok || user == null || user.LastError == null ? "" : " (" + user.LastError.sError + ")");
    }

    /// <summary>
    /// Each call creates a new User with a fresh Guid, so the two log-ons never share a User
    /// object.
    /// </summary>
    private static User LogOn(string name, string password)
    {
        var user = new User(Guid.NewGuid(), "example-" + name, E_CLIENTAPPID.MOBILE_SDK, "");
        // A refused or throwing log-on is only counted in s_Failed; the User is still returned and
        // Main checks the count.
        Job("log-on " + name, user, () => user.Login(name, password, s_Host, s_Port));
        // Called whether or not the log-on above succeeded.
        user.GetEvents();
        return user;
    }

    /// <summary>
    /// Returns 1 when no server is found or a log-on fails; otherwise the process ends through
    /// Environment.Exit at the end.
    /// </summary>
    private static int Main(string[] args)
    {
        // Locating the server: the argument, the host cache file beside the program, or the SRV record.
        SrvLocatorStorage.Instance.LoadUCAddressInformation(AppDomain.CurrentDomain.BaseDirectory);
        if (args.Length > 0)
        {
            // "host:7300" gives the host and port 7300; "host" alone keeps the port 7222.
            string[] parts = args[0].Split(':');
            s_Host = parts[0];
            if (parts.Length > 1) s_Port = int.Parse(parts[1]);
        }
        else
        {
            // The first argument is left empty and the domain comes from the PresenceDomain app
            // setting; ResolveDns is expected to fill ServerName and ServerPort.
            var item = new UCServerItem("", ConfigurationManager.AppSettings["PresenceDomain"]);
            item.ResolveDns();
            if (string.IsNullOrEmpty(item.ServerName))
            {
                Console.WriteLine("No UC server found for presence domain {0} (no SRV record _ctiserver._tcp.{0}).", item.PresenceDomain);
                return 1;
            }
            s_Host = item.ServerName;
            s_Port = item.ServerPort;
        }
        Console.WriteLine("UC server: {0}:{1}", s_Host, s_Port);

        // Both users are logged on before the check below, so the output shows every failed
        // log-on, not just the first one.
        User alice = LogOn("alice", "alice"), bob = LogOn("bob", "bob");
        if (s_Failed > 0) return 1;
        // `me` supplies the business phone number for the line jobs and the contact id for the AV
        // call.
        Contact me = alice.GetMyContact();
        // bobId is reused by the rights, contact, AV and chat jobs.
        string bobId = bob.GetMyContact().sContactId;
        // Passes only when Login returns false. The user is null, so no LastError text is added.
        Job("wrong password refused", null, () => !new User().Login("alice", "wrong", s_Host, s_Port));

        // && short-circuits: the reset runs only if setting the absent state succeeded.
        Job("presence: absent", alice, () => alice.SetMyAbsentState(E_ABSENTSTATE.OUTOFOFFICE) && alice.ResetAbsentState());
        Job("presence: note, idle", alice, () => alice.SetMyCustomNote("Example running") && alice.SetIdleState(E_CONTACT_STATE_PRIMARY.AVAILABLE));
        Job("presence: rights", alice, () => alice.SetMyDynamicRights(new List<UserDynamicRights> { new UserDynamicRights(bobId, E_DYNAMIC_RIGHT_LEVEL.TEAM_MEMBER) }));

        Job("contacts: find bob", alice, () => string.Join(", ", alice.Contacts.Find("Brown").Select(c => ((NetDatabaseContact)c).sDisplayName)));
        // Single() throws unless exactly one contact comes back, and the message is then printed
        // as the result.
        Job("contacts: open bob", alice, () => "presence " + Common.GetContactPresenceState(alice.Contacts.Open(new List<string> { bobId }).Single().lPresenceState));
        // "!failed" marks a false return so that Job counts it, because a string result is
        // otherwise treated as ok.
        Job("contacts: status search", alice, () => alice.ContactStatus.GetStatusRequest(new List<string> { bobId }, out var states) ? "presence " + Common.GetContactPresenceState(states.Single().lPresenceState) : "!failed");

        Job("favourites: add, remove bob", alice, () =>
        {
            // The first group list is used as the favourites; First() throws when there is none.
            ContactGroupList favourites = alice.ClientContent.GetGroupLists().First();
            var group = new ContactGroup { GroupName = "Example" };
            if (!alice.ClientContent.AddGroup(favourites, ref group)) return false;
            // The group is read back by name because the job needs the server's copy; Single()
            // throws if zero or several groups are named "Example".
            group = alice.ClientContent.GetGroups().Single(g => g.GroupName == "Example");
            ClientContentContact bobEntry = alice.ClientContent.AddContact(group, (NetDatabaseContact)alice.Contacts.Find("Brown").First());
            // Cleans up in the reverse order of adding (contact first, then group), and stops at
            // the first false.
            return bobEntry != null && alice.ClientContent.RemoveContact(group, bobEntry) && alice.ClientContent.RemoveGroup(favourites, group);
        });

        // Filled by MakeCall through out and read by the hold and drop jobs; it stays null if the
        // call job fails or throws.
        string call = null;
        Job("lines: monitor", alice, () => alice.PhoneLines.MonitorStart(me.remoteContact.sPhoneBusiness));
        // Calls line "202", the line whose snapshot bob reads in the next job.
        Job("lines: call bob", alice, () => alice.PhoneLines.MakeCall(me.remoteContact.sPhoneBusiness, "202", false, out call) ? call : "!failed");
        // Answers the single call on bob's line "202"; Single() throws if the snapshot holds no
        // call or several.
        Job("lines: bob answers", bob, () => bob.PhoneLines.GetCtiPhoneLineSnapshot("202", out var line) && bob.PhoneLines.AnswerCall(line.seqCalls.Single().sConnectionID));
        // Hold true, then hold false, then one digit, all on the same call id, each step only if
        // the one before succeeded.
        Job("lines: hold, retrieve", alice, () => alice.PhoneLines.Hold(true, call) && alice.PhoneLines.Hold(false, call) && alice.PhoneLines.DialDigits(call, "1"));
        Job("lines: drop", alice, () => alice.PhoneLines.DropCall(call));
        // Each change is followed by its undo (forward, then remove forward; DND on, then off), so
        // if every step succeeds the line ends as it started.
        Job("lines: forward, DND", bob, () => bob.PhoneLines.ForwardCall("202", "201") && bob.PhoneLines.RemoveForward("202")
            && bob.PhoneLines.SetDoNotDisturb("202", true) && bob.PhoneLines.SetDoNotDisturb("202", false));

        Job("journal: entries", bob, () => bob.Journal.GetEntries(new NetDatabaseJournalFindExtendedOptions(), out var entries) ? entries.Count + " entries" : "!failed");
        // The memo and read flag are set on the first returned entry; First() throws on an empty
        // journal.
        Job("journal: missed, memo", bob, () => bob.Journal.GetMissedCalls(7, true, out var counters) && bob.Journal.GetEntries(new NetDatabaseJournalFindExtendedOptions(), out var entries)
            && bob.Journal.UpdateMemo(entries.First(), "seen") && bob.Journal.UpdateReadFlag(entries.First(), true));

        Job("tasks", alice, () =>
        {
            // Add returns the new id or null, and null makes the job fail without trying SetState
            // or Remove.
            string id = alice.Tasks.Add(new NetDatabaseTask { sSubject = "Call Bob back", sOwner = "alice", dateStartDate = DateTime.UtcNow });
            return id != null && alice.Tasks.SetState(E_TASK_STATE.DONE, id) && alice.Tasks.Remove(id);
        });
        // The entry is saved and then removed under the same fixed id "example".
        Job("appointments", alice, () => alice.Appointments.SetEntry(new AppointmentEntry { sEntryID = "example", sOwner = "alice", sSubject = "Demo", bIsValid = true,
            dateStart = DateTime.UtcNow, dateEnd = DateTime.UtcNow.AddHours(1) }) && alice.Appointments.RemoveEntry("example"));

        Job("AV: call bob", alice, () =>
        {
            // AVMakeCall fills this by ref; the job prints its sCallId.
            var ids = new AVCallAndConnectionId();
            return alice.AVCall.AVMakeCall(new AVMakeCallArgument { sUriFrom = me.sContactId, sUriTo = bobId, lCallType = 1, sContentType = "application/sdp" }, ref ids) ? ids.sCallId : "!failed";
        });
        // Prints the URIs of all returned configurations, joined by spaces.
        Job("AV: STUN/TURN", alice, () => alice.AVCall.AskServerForSTUNandTURNConfig(5000, true, out var config) ? string.Join(" ", config.SelectMany(c => c.URIList)) : "!failed");

        Job("chat: write bob", alice, () =>
        {
            string conversation = null;
            // Create fills the conversation id by ref, and SendMessage uses it with a fresh Guid
            // as the message id.
            return alice.Conversation.Create(new ConversationParty(bobId), ref conversation) && alice.Conversation.SendMessage(conversation, Guid.NewGuid().ToString(), "Hello Bob");
        });
        // A number result always counts as ok; only an exception shows a problem here, as its
        // message.
        Job("chat: bob's unread", bob, () => bob.Conversation.GetUnreadMessageCount(true) + " unread");

        Job("capabilities", alice, () => alice.Capabilities.SetClientCapabilities(alice.Capabilities.GetClientCapabilityXML_AVChat(true, true).ToString()));
        Job("licensed features", alice, () => alice.ServerSettings.GetLicensedFeatureCount(out var licences) ? string.Join(", ", licences.GetFeatureCountInfo.Select(f => f.Feature + " " + f.Count)) : "!failed");

        // A separate User that logs on through Admin.Login instead of User.Login.
        var admin = new User(Guid.NewGuid(), "example-admin", E_CLIENTAPPID.MOBILE_SDK, "");
        Job("admin: log-on", admin, () => admin.Admin.Login("admin", "admin", s_Host, s_Port));
        Job("admin: user profiles", admin, () => string.Join(", ", admin.Admin.GetUserProfiles(E_USERPROFILE_FILTER.NOSTATEFILTER, false).Select(p => p.sUserName)));
        // Only the two bool results matter; the settings read through out are discarded.
        Job("admin: settings", admin, () => admin.Admin.GetUserManagerSettings(out var um) && admin.Admin.GetDatabaseManagerSettings(out var db));

        // Set before the session is created.
        alice.bStoreEvents = true;
        var session = alice.CreateEventSession(60);
        session.AddEventTypes(new List<E_UCEVENTSTORE_ARG_TYPE> { E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs }, false);
        // The etag is taken before bob's note change, so polling from it can return that change.
        Guid etag = session.GetCurrentETag(), next = Guid.Empty;
        bob.SetMyCustomNote("Back soon");
        System.Threading.Thread.Sleep(500);
        // A null result from GetEvents is printed as 0 events.
        Job("event store: polled", alice, () => (session.GetEvents(etag, ref next) ?? new List<UCServerConnector.Eventing.EventStorageItem>()).Count + " events");
        // No user is passed, so a failure shows no LastError text.
        Job("diagnostics", null, () => new ConnectorAnalyse().getUserGUIDs().Tables[0].Rows.Count + " clients");

        // The log-offs are chained with &&, so if alice's fails, bob and admin are not logged off.
        Job("log-off", alice, () => alice.Logoff() && bob.Logoff() && admin.Admin.Logoff());
        // Writes the locator data to the program directory, the same place Main loaded it from at
        // start.
        SrvLocatorStorage.Instance.SaveUCAddressInformation(AppDomain.CurrentDomain.BaseDirectory);
        Console.WriteLine(s_Failed == 0 ? "All jobs ran." : s_Failed + " jobs failed.");
        // Ends the process with 0 or 1 here, so the return below is never reached.
        Environment.Exit(s_Failed == 0 ? 0 : 1);
        // Unreachable; it only gives the int method a final return.
        return 0;
    }
}
