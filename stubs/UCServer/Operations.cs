// Stand-in for the UC server (see UCServer.cs): its in-memory state and the dispatch table of the
// operations that 013_UCServerConnector uses, each answered from that state.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using Op = ENetASNLibV4.ENetUCOperation;

namespace UCServerStandIn
{
    /// <summary>A call on a simulated line.</summary>
    public sealed class UCCall
    {
        public string Id, Line, Remote;
        public long State = 0x4;                 // E_CTI_CALLSTATE: dialing
        public bool Outbound, Recording;
        public string Digits = "", Conference = "";
        public UCCall Peer;
        public double Created = UCServer.Now, Connected;
    }

    /// <summary>A user of the server: account, contact card, presence, line and personal stores.</summary>
    public sealed class UCUser
    {
        public string Name, Password, DisplayName, Line, ContactId;
        public bool Anonymous, Admin;
        public AsnAbsentState Absent;
        public string Note = "";
        public long Idle;
        public bool DoNotDisturb;
        public readonly List<AsnLineForward> Forwards = new List<AsnLineForward>();
        public AsnRemoteOfficeState RemoteOffice = new AsnRemoteOfficeState("", 0, "");
        public readonly List<UCCall> Calls = new List<UCCall>();
        public readonly List<AsnUserDynamicRights> Rights = new List<AsnUserDynamicRights>();
        public readonly List<string> Challenges = new List<string>();
        public readonly List<AsnNetDatabaseJournal> Journal = new List<AsnNetDatabaseJournal>();
        public readonly List<AsnNetDatabaseTask> Tasks = new List<AsnNetDatabaseTask>();
        public readonly List<AsnAppointmentEntry> Appointments = new List<AsnAppointmentEntry>();
        public AsnXMLClientContent Content = new AsnXMLClientContent();
        public int ContentRevision;
        public byte[] Capabilities = new byte[0];
        public readonly List<string> PushRegistrations = new List<string>();
    }

    public sealed partial class UCServer
    {
        public string Domain = "uc.test";
        public readonly Dictionary<string, UCUser> Users = new Dictionary<string, UCUser>(StringComparer.OrdinalIgnoreCase);
        public readonly List<AsnGroupProfile> Groups = new List<AsnGroupProfile>();
        public readonly Dictionary<string, string> Admins = new Dictionary<string, string> { { "admin", "admin" } };
        public readonly List<string> ActivitySources = new List<string>();
        public readonly List<string> MobileDevices = new List<string>();
        public readonly List<AsnActivitiesSetEntry> Activities = new List<AsnActivitiesSetEntry>();
        /// <summary>Conversations: id -> parties' contact ids and messages.</summary>
        public readonly Dictionary<string, Tuple<List<AsnConversationParty>, List<AsnConversationMessage>, HashSet<string>>> Chats =
            new Dictionary<string, Tuple<List<AsnConversationParty>, List<AsnConversationMessage>, HashSet<string>>>();
        public AsnConfigSTUNandTURN Stun = new AsnConfigSTUNandTURN(3600, 1, L(new[] { "stun:127.0.0.1:3478" }), null, "turnpass", "turnuser");
        public readonly AsnIntegerPairList Licences = new AsnIntegerPairList(new AsnIntegerPair(1, 25), new AsnIntegerPair(2, 50), new AsnIntegerPair(3, 25), new AsnIntegerPair(4, 1), new AsnIntegerPair(5, 0));
        public AsnMetaDirectorySettings MetaSettings = new AsnMetaDirectorySettings { iMetaPort = new Asn1Integer(389), u8sMetaServer = S("127.0.0.1"), u8sBaseDN = S("dc=uc,dc=test") };
        public AsnMetaDirectorySettings PhoneBookSettings = new AsnMetaDirectorySettings { iMetaPort = new Asn1Integer(389), u8sMetaServer = S("127.0.0.1"), u8sBaseDN = S("ou=phonebooks,dc=uc,dc=test") };
        public AsnGetUserManagerSettingsResult UserManagerSettings = new AsnGetUserManagerSettingsResult { bAutoBindFirstLine = new Asn1Boolean(true), iSelectedUMMode = new Asn1Integer(1), u8slistPresenceDomain = L(new[] { "uc.test" }) };
        public AsnGetDatabaseManagerSettingsResult DatabaseSettings = new AsnGetDatabaseManagerSettingsResult("appointments", "conversations", "ucserver", "memory", "", "journal", "", "offline", "", "127.0.0.1", "tasks", "tracker");
        public AsnLocationInformation2 Location = new AsnLocationInformation2 { iCountryID = new Asn1Integer(49), u8sLocationID = S("default"), u8sCountryCode = S("49"), u8sInternationalPrefix = S("00"), u8sNationalPrefix = S("0") };
        private int m_Counter;

        public UCUser AddUser(string name, string password, string displayName, string line)
        {
            lock (m_Sync)
            {
                var u = new UCUser { Name = name, Password = password, DisplayName = displayName, Line = line, ContactId = "sip:" + name.ToLowerInvariant() + "@" + Domain };
                Users[name] = u;
                return u;
            }
        }

        private string NewId(string prefix) { return prefix + (++m_Counter); }
        private UCUser ByContact(string id) { return Users.Values.FirstOrDefault(u => string.Equals(u.ContactId, id, StringComparison.OrdinalIgnoreCase)); }
        private UCUser ByLine(string number) { return Users.Values.FirstOrDefault(u => u.Line == number); }
        private UCUser Me(Session s) { return s.User; }
        private static Refusal Fail(long code, string text) { return new Refusal(code, text); }

        #region presence
        /// <summary>The presence of a user: primary state and additional bits (E_CONTACT_STATE_*).</summary>
        public long PresenceOf(UCUser u)
        {
            long primary = u.Absent != null ? 3 : u.Calls.Count > 0 ? 2 : u.DoNotDisturb ? 4 : u.Idle > 1 ? u.Idle : 1;
            if (u.Calls.Count > 0) primary |= 0x4000000;                       // IN_A_CALL
            if (Sessions(u).Count == 0) primary |= 0x8000000;                  // OFFLINE
            if (u.Note.Length > 0) primary |= 0x10000000;                      // NOTESET
            return primary;
        }

        private AsnNetDatabaseContact Card(UCUser u)
        {
            string[] names = u.DisplayName.Split(new[] { ' ' }, 2);
            return new AsnNetDatabaseContact
            {
                bValid = new Asn1Boolean(true), iCtiServerUser = new Asn1Integer(1), u8sCtiServerUserName = S(u.Name),
                u8sDisplayName = S(u.DisplayName), u8sFirstName = S(names[0]), u8sLastName = S(names.Length > 1 ? names[1] : ""),
                u8sCompany = S("UC test"), u8sPhoneBusiness = S(u.Line), u8sEMail = S(u.Name + "@" + Domain), u8sSIPAddress = S(u.ContactId),
                u8sEntryID = S(u.ContactId), u8sDatabaseName = S("CtiUser"), u8sEntryIDDB = S("CtiUser"), u8sEntryIDStore = S("UCServer")
            };
        }

        private AsnContactPhoneLine PhoneLine(UCUser u)
        {
            return new AsnContactPhoneLine
            {
                bDoNotDisturb = new Asn1Boolean(u.DoNotDisturb), iState = new Asn1Enumerated(1), iType = new Asn1Integer(0),
                seqCalls = new AsnContactCallInformationList(u.Calls.Select(c => new AsnContactCallInformation
                {
                    bOutbound = new Asn1Boolean(c.Outbound), iCallState = new Asn1Integer(c.State), u8sConnectionID = S(c.Id),
                    u8sLinePhoneNumber = S(c.Line), u8sCurrentNumberSC = S(c.Remote), iPresenceState = new Asn1Integer(PresenceOf(u))
                }).ToArray()),
                seqLineForwards = new AsnLineForwardList(u.Forwards.ToArray()), u8sDescriptor = S(u.DisplayName),
                u8sLinePhoneNumber = S(u.Line), u8sNumber = S(u.Line)
            };
        }

        private AsnContact ContactOf(UCUser u)
        {
            return new AsnContact
            {
                u8sContactId = S(u.ContactId), iPresenceState = new Asn1Integer(PresenceOf(u)), asnRemoteContact = Card(u),
                asnAbsentState = u.Absent, asnCustomNote = new AsnCustomNote(null, S(u.ContactId), S(u.Note), S(u.Name)),
                seqPhoneLines = new AsnContactPhoneLineList(PhoneLine(u)), seqActualAppointments = new SEQAppointmentList(Current(u).ToArray()),
                asnNextAppointment = Current(u).FirstOrDefault() ?? new AsnAppointmentEntry { bIsValid = new Asn1Boolean(false) },
                iContactFeatureSet = new Asn1Integer(0x1), iMonitorAccessRights = new Asn1Integer(0x7), iStaticRights = new Asn1Integer(0x7)
            };
        }

        private IEnumerable<AsnAppointmentEntry> Current(UCUser u)
        {
            double now = Now;
            return u.Appointments.Where(a => a.stStart.mValue <= now && a.stEnd.mValue >= now);
        }

        /// <summary>Tells everyone who opened the user's contact, and the user's own sessions, of a change.</summary>
        private void PresenceChanged(UCUser u)
        {
            After(() =>
            {
                var state = new AsnPresenceState
                {
                    contactID = S(u.ContactId), iPresenceState = new Asn1Integer(PresenceOf(u)), asnRemoteContact = Card(u), u8sNote = S(u.Note),
                    seqPhoneLines = new AsnContactPhoneLineList(PhoneLine(u)), iContactConnectionState = new Asn1Integer(Sessions(u).Count > 0 ? 1 : 0),
                    u8sAbsentMessage = S(u.Absent == null ? "" : T(u.Absent.u8sMessage)), u8sAbsentReason = S(u.Absent == null ? "" : T(u.Absent.u8sAbsentReason)),
                    appointmentEntryList = new SEQAppointmentList(Current(u).ToArray())
                };
                foreach (Session s in Sessions().Where(x => x.OpenedContacts.Contains(u.ContactId)))
                    s.Push(Op.PresenceStateChanged, state);
                foreach (Session s in Sessions(u))
                {
                    s.Push(Op.UpdateMyContactConfiguration, new AsnUpdateMyContactConfigurationArgument(ContactOf(u)));
                    foreach (var search in s.StatusSearches)
                        foreach (string row in search.Value.Where(r => r.Split('|')[1] == u.ContactId))
                            s.Push(Op.ContactStatusResultEvent, new AsnContactStatusResultEntry(long.Parse(row.Split('|')[0]), search.Key, PresenceOf(u), u.ContactId));
                }
                foreach (Session s in Sessions())
                    foreach (var search in s.StatusSearches)
                        foreach (string row in search.Value.Where(r => r.Split('|')[1] == u.ContactId))
                            if (s.User != u)
                                s.Push(Op.ContactStatusResultEvent, new AsnContactStatusResultEntry(long.Parse(row.Split('|')[0]), search.Key, PresenceOf(u), u.ContactId));
            });
        }
        #endregion

        #region lines
        private AsnCtiCallInformation CallInfo(UCCall c)
        {
            UCUser owner = ByLine(c.Line), remote = ByLine(c.Remote);
            return new AsnCtiCallInformation
            {
                u8sConnectionID = S(c.Id), u8sLinePhoneNumber = S(c.Line), iCallState = new Asn1Integer(c.State), bOutbound = new Asn1Boolean(c.Outbound),
                bInternal = new Asn1Boolean(remote != null), u8sRemoteNumberSC = S(c.Remote), u8sLocalNumberSC = S(c.Line),
                pRemoteContact = remote != null ? Card(remote) : null, pLocalContact = owner != null ? Card(owner) : null,
                iCallRecordingState = new Asn1Integer(c.Recording ? 1 : 0), iFeatures = new Asn1Integer(Features(c)),
                iCallType = new Asn1Integer(c.Conference.Length > 0 ? 2 : 0), u8sConferenceCtlrID = S(c.Conference), u8sNote = S(c.Digits),
                utcCallCreated = new AsnSystemTime(c.Created), utcCallConnected = new AsnSystemTime(c.Connected)
            };
        }

        private static long Features(UCCall c)
        {
            switch (c.State)
            {
                case 0x2: return 0x1 | 0x20 | 0x200 | 0x400;                                  // offering: answer, hang up, redirect, pick up
                case 0x20: return 0x20 | 0x2000 | 0x1000 | 0x10 | 0x20000 | 0x200000 | 0x1000000 | 0x2000000 | 0x100;
                case 0x80: return 0x20 | 0x4000 | 0x1000;
                default: return 0x20;
            }
        }

        /// <summary>Sends a call's new state to the sessions that monitor its line.</summary>
        private void Notify(UCCall c, long reason)
        {
            var info = CallInfo(c);
            After(() =>
            {
                foreach (Session s in Sessions())
                    foreach (var m in s.Monitors.Where(m => m.Value == c.Line))
                        s.Push(Op.CtiNotifyLineCallInformationChanged, new AsnCtiNotifyLineCallInformationChangedArgument(info, null, reason, c.Line, m.Key));
            });
        }

        private void NotifyLine(string line, Func<string, Asn1Type> argument, Op op)
        {
            After(() =>
            {
                foreach (Session s in Sessions())
                    foreach (var m in s.Monitors.Where(m => m.Value == line))
                        s.Push(op, argument(m.Key));
            });
        }

        private UCCall Call(Session s, string id)
        {
            foreach (UCUser u in Users.Values)
                foreach (UCCall c in u.Calls)
                    if (c.Id == id && (u == s.User || s.Monitors.ContainsValue(c.Line)))
                        return c;
            throw Fail(3, "Unknown connection " + id);
        }

        private void SetState(UCCall c, long state, long reason)
        {
            c.State = state;
            if (state == 0x20 && c.Connected == 0) c.Connected = Now;
            Notify(c, reason);
            PresenceChanged(ByLine(c.Line));
        }

        /// <summary>A call ends: both ends are dropped and written to the journal of each user.</summary>
        private void Drop(UCCall c)
        {
            foreach (UCCall x in new[] { c, c.Peer }.Where(x => x != null))
            {
                UCUser u = ByLine(x.Line);
                if (!u.Calls.Remove(x)) continue;
                SetState(x, 0x100, 11);
                SetState(x, 0x1, 12);
                UCUser remote = ByLine(x.Remote);
                var entry = new AsnNetDatabaseJournal
                {
                    u8sConnectionID = S(x.Id), iCallType = new Asn1Integer(0), iOrigin = new Asn1Integer(x.Outbound ? 1 : 0),
                    iDurationConnected = new Asn1Integer(x.Connected == 0 ? 0 : (long)((Now - x.Connected) * 86400)), iReadFlag = new Asn1Integer(x.Outbound ? 1 : 0),
                    stStartTime = new AsnSystemTime(x.Created), u8sLineUserName = S(u.Name), u8sRemoteNumberSC = S(x.Remote),
                    u8sSubject = S(remote != null ? remote.DisplayName : x.Remote), u8sMemo = S("")
                };
                u.Journal.Add(entry);
                After(() => { foreach (Session s in Sessions(u)) s.Push(Op.JournalEntryChanged, new AsnJournalEntryChangedArgument(1, entry)); });
            }
        }

        /// <summary>A new call from one line to a number; an internal number rings the other line.</summary>
        private UCCall Dial(UCUser from, string to)
        {
            var c = new UCCall { Id = NewId("call-"), Line = from.Line, Remote = to, Outbound = true };
            from.Calls.Add(c);
            SetState(c, 0x4, 1);
            UCUser callee = ByLine(to);
            // A number that is no user's line gets no other party here, so the call stays in the
            // dialing state (0x4) until it is dropped, whereas the real server would hand the call
            // to the telephone system.
            if (callee == null)
                return c;
            var fwd = callee.Forwards.FirstOrDefault(f => (f.iForwardMode.mValue & 0x1) != 0);
            if (callee.DoNotDisturb || callee == from)
            {
                SetState(c, 0x10, 10);
                return c;
            }
            if (fwd != null && ByLine(T(fwd.u8sDestination)) != null && ByLine(T(fwd.u8sDestination)) != from)
                callee = ByLine(T(fwd.u8sDestination));
            var r = new UCCall { Id = NewId("call-"), Line = callee.Line, Remote = from.Line, Outbound = false, State = 0x2, Peer = c };
            c.Peer = r;
            callee.Calls.Add(r);
            SetState(r, 0x2, 0);
            SetState(c, 0x8, 2);
            return c;
        }

        private void Connect(UCCall c)
        {
            SetState(c, 0x20, 3);
            if (c.Peer != null) SetState(c.Peer, 0x20, 3);
        }
        #endregion

        private bool Rejected(AsnNetDatabaseFindOptions o, UCUser u)
        {
            Func<Asn1UTF8String, string, bool> no = (p, v) => T(p).Length > 0 && v.IndexOf(T(p), StringComparison.OrdinalIgnoreCase) < 0;
            AsnNetDatabaseContact c = Card(u);
            return u.Anonymous || no(o.u8sFirstName, T(c.u8sFirstName)) || no(o.u8sLastName, T(c.u8sLastName)) || no(o.u8sCompanyName, T(c.u8sCompany))
                || no(o.u8sPhoneNo, u.Line) || no(o.u8sEMail, T(c.u8sEMail)) || no(o.u8sUser, u.Name);
        }

        private static bool Has(AsnBits flags, int bit) { return flags != null && flags.Get(bit); }

        private IEnumerable<AsnNetDatabaseJournal> FindJournal(Session s, AsnNetDatabaseJournalFindOptions o)
        {
            var lines = L(o.u8slistLineUserNames);
            IEnumerable<AsnNetDatabaseJournal> all = Users.Values.Where(u => u == s.User || lines.Contains(u.Name, StringComparer.OrdinalIgnoreCase)).SelectMany(u => u.Journal);
            double from = o.stStartTimeFrom == null ? 0 : o.stStartTimeFrom.mValue, to = o.stStartTimeTo == null || o.stStartTimeTo.mValue == 0 ? double.MaxValue : o.stStartTimeTo.mValue;
            all = all.Where(j => j.stStartTime.mValue >= from && j.stStartTime.mValue <= to);
            // Bits as E_JOURNAL_FILTER_FLAGS: 2 inbound, 3 outbound, 4 connected, 5 not connected, 6 memo, 7 no memo, 8 unread.
            if (Has(o.bsFlags, 2) && !Has(o.bsFlags, 3)) all = all.Where(j => j.iOrigin.mValue == 0);
            if (Has(o.bsFlags, 3) && !Has(o.bsFlags, 2)) all = all.Where(j => j.iOrigin.mValue == 1);
            if (Has(o.bsFlags, 5)) all = all.Where(j => j.iDurationConnected.mValue == 0);
            if (Has(o.bsFlags, 6)) all = all.Where(j => T(j.u8sMemo).Length > 0);
            if (Has(o.bsFlags, 8)) all = all.Where(j => j.iReadFlag.mValue == 0);
            if (T(o.u8sFilterText).Length > 0) all = all.Where(j => (T(j.u8sSubject) + T(j.u8sMemo) + T(j.u8sRemoteNumberSC)).IndexOf(T(o.u8sFilterText), StringComparison.OrdinalIgnoreCase) >= 0);
            all = all.OrderByDescending(j => j.stStartTime.mValue);
            return o.iMaxNumEntries != null && o.iMaxNumEntries.mValue > 0 ? all.Take((int)o.iMaxNumEntries.mValue) : all;
        }

        private void ForJournal(Session s, UTF8StringList ids, Action<AsnNetDatabaseJournal> change)
        {
            var wanted = L(ids);
            foreach (var j in s.User.Journal.Where(j => wanted.Contains(T(j.u8sConnectionID))).ToList())
            {
                change(j);
                After(() => s.Push(Op.JournalEntryChanged, new AsnJournalEntryChangedArgument(2, j)));
            }
        }

        private IEnumerable<AsnNetDatabaseTask> FindTasks(Session s, AsnNetDatabaseTaskFindOptions o)
        {
            var owners = L(o == null ? null : o.u8slistOwnerNames);
            if (owners.Count == 0) owners.Add(s.User.Name);
            IEnumerable<AsnNetDatabaseTask> all = Users.Values.Where(u => owners.Contains(u.Name, StringComparer.OrdinalIgnoreCase)).SelectMany(u => u.Tasks);
            // Bits as E_TASK_FILTER_FLAGS: 3 only not finished, 4 only not started.
            if (o != null && Has(o.bsFlags, 3)) all = all.Where(t => t.iState.mValue != 4);
            if (o != null && Has(o.bsFlags, 4)) all = all.Where(t => t.iState.mValue == 0);
            return o != null && o.iMaxNumEntries != null && o.iMaxNumEntries.mValue > 0 ? all.Take((int)o.iMaxNumEntries.mValue) : all;
        }

        private IEnumerable<AsnNetDatabaseTask> Tasks(UTF8StringList ids)
        {
            var wanted = L(ids);
            return Users.Values.SelectMany(u => u.Tasks).Where(t => wanted.Contains(T(t.u8sTaskID))).ToList();
        }

        private void TasksChanged(Op op, IEnumerable<AsnNetDatabaseTask> tasks)
        {
            var list = tasks.ToList();
            After(() =>
            {
                foreach (var owner in list.GroupBy(t => T(t.u8sOwner)))
                    foreach (Session s in Sessions(Users.ContainsKey(owner.Key) ? Users[owner.Key] : null).Where(x => x.User.Name.Equals(owner.Key, StringComparison.OrdinalIgnoreCase)))
                        s.Push(op, op == Op.TaskItemsRemoved ? (Asn1Type)new AsnTaskItemsRemovedArgument(null, L(owner.Select(t => T(t.u8sTaskID))))
                            : op == Op.TaskItemsAdded ? (Asn1Type)new AsnTaskItemsAddedArgument(new AsnNetDatabaseTaskList(owner.ToArray()))
                            : new AsnTaskItemsModifiedArgument(new AsnNetDatabaseTaskList(owner.ToArray())));
            });
        }

        private void Chat(Session s, string id, Action<Tuple<List<AsnConversationParty>, List<AsnConversationMessage>, HashSet<string>>> change, Op op, Asn1Type push)
        {
            Tuple<List<AsnConversationParty>, List<AsnConversationMessage>, HashSet<string>> chat;
            if (!Chats.TryGetValue(id, out chat))
                throw Fail(4, "Unknown conversation " + id);
            change(chat);
            After(() =>
            {
                foreach (var p in chat.Item1)
                    foreach (Session x in Sessions(ByContact(T(p.u8sContactID))).Where(x => x != s))
                        x.Push(op, push);
            });
        }

        private AsnConversationLog Log(UCUser u, string id, bool overview)
        {
            var chat = Chats[id];
            var unread = chat.Item2.Where(m => !chat.Item3.Contains(u.ContactId + "|" + T(m.u8sMessageID)) && T(m.senderParty.u8sContactID) != u.ContactId).ToList();
            return new AsnConversationLog(new AsnConversationPartyList(chat.Item1.ToArray()), unread.Count, new AsnConversationPartyList(chat.Item1.ToArray()),
                new AsnConversationMessageList((overview ? chat.Item2.Skip(Math.Max(0, chat.Item2.Count - 1)) : chat.Item2).ToArray()), id);
        }

        private IEnumerable<string> MyChats(UCUser u)
        {
            return Chats.Where(c => c.Value.Item1.Any(p => T(p.u8sContactID) == u.ContactId)).Select(c => c.Key);
        }

        private AsnUserProfile Profile(UCUser u)
        {
            return new AsnUserProfile
            {
                asnUserContact = Card(u), iEnabled = new Asn1Integer(1), iUserStaticRights = new Asn1Integer(u.Admin ? 0xFF : 0x7),
                u8sUserName = S(u.Name), u8sSAMAccountName = S(u.Name), u8sSIPURI = S(u.ContactId), u8sPhoneNumber = S(u.Line),
                u8sHomeServer = S("127.0.0.1"), u8sobjectGUID = S(u.ContactId), userDynamicRights = new AsnUserDynamicRightsList(u.Rights.ToArray()),
                userMonitorLineList = new AsnUserMonitorLineList(new AsnUserMonitorLine(u.Line))
            };
        }

        /// <summary>The dispatch table: the operations the connector uses, each answered from the state above.</summary>
        private void BuildTable()
        {
            // Log-on
            On<AsnNegotiateServerConnectionArgument>(Op.NegotiateServerConnection, (s, a) =>
            {
                foreach (var p in Params(a.optionalParams)) s.Negotiated[p.Key] = p.Value;
                var answer = new List<object> { "ServerVersion", "1.0", "ProductVersion", "UC server stand-in", "ServerConnectionId", NewId("con-"),
                    "PresenceDomains", Domain };
                if (s.Negotiated.ContainsKey("AnonymousLogin") && s.Negotiated["AnonymousLogin"] == "1")
                {
                    UCUser anonymous = AddUser(NewId("anonymous-"), "", "Guest " + s.Negotiated["AnonymousHintData"], "");
                    anonymous.Anonymous = true;
                    answer.AddRange(new object[] { "AnonymousUserName", anonymous.Name });
                }
                return new AsnNegotiateServerConnectionResult(Math.Min(30, a.iClientProtocolVersion.mValue), 0, Params(answer.ToArray()), Encoding.ASCII.GetBytes(s.Challenge));
            });
            On<AsnStartTLSArgument>(Op.StartTLS, (s, a) => { s.Transport.ExpectTls(Certificate); return null; });
            On<AsnSetClientAuthenticationArgument>(Op.SetClientAuthentication, (s, a) => new AsnSetClientAuthenticationResult());
            On<AsnKeepAliveArgument>(Op.KeepAlive, (s, a) => { s.KeepAlives++; return null; });
            On<AsnLogonArgument>(Op.Logon, (s, a) =>
            {
                var auth = a.authentication == null ? null : a.authentication.GetElement();
                string name = auth is AsnAuthenticationSimple ? T(((AsnAuthenticationSimple)auth).u8sUserName) : auth is AsnAuthenticationSimpleCrypt ? T(((AsnAuthenticationSimpleCrypt)auth).u8sUserName) : "";
                UCUser u;
                if (!Users.TryGetValue(name, out u)
                    || (auth is AsnAuthenticationSimple && T(((AsnAuthenticationSimple)auth).u8sPassword) != u.Password)
                    || (auth is AsnAuthenticationSimpleCrypt && T(((AsnAuthenticationSimpleCrypt)auth).u8sPasswordCrypted) != Crypt(u.Password, s.Challenge))
                    || !(auth is AsnAuthenticationSimple || auth is AsnAuthenticationSimpleCrypt))
                    throw Fail(1, "Invalid user name or password");
                s.User = u;
                Console.WriteLine("{0} logged on over {1}", u.Name, s.Transport.Tls ? "TLS" : "plain TCP");
                PresenceChanged(u);
                return new AsnLogonResult(ContactOf(u));
            });
            On<AsnLogoffArgument>(Op.Logoff, (s, a) => { s.LoggedOff = true; if (s.User != null) PresenceChanged(s.User); return null; });

            // Own presence, rights
            On<AsnAbsentStateSetUserArgument>(Op.AbsentStateSetUser, (s, a) =>
            {
                UCUser u = ByContact(T(a.absentState.u8sContactId)) ?? Me(s);
                if (u != Me(s)) throw Fail(2, "Access denied");
                u.Absent = a.absentState.iAbsentState.mValue == 0 ? null : Complete(a.absentState);
                if (u.Absent != null) { u.Absent.u8sContactId = S(u.ContactId); u.Absent.u8sUsername = S(u.Name); }
                PresenceChanged(u);
                After(() => { foreach (Session x in Sessions(u)) x.Push(Op.UpdateMyAbsentState, new AsnUpdateMyAbsentStateArgument(u.Absent ?? new AsnAbsentState(0, PresenceOf(u)))); });
                return null;
            });
            On<AsnAbsentStateGetUserArgument>(Op.AbsentStateGetUser, (s, a) =>
            {
                UCUser u = T(a.u8sContactID).Length == 0 ? Me(s) : ByContact(T(a.u8sContactID)) ?? throw Fail(3, "Unknown contact");
                return new AsnAbsentStateGetUserResult(u.Absent ?? new AsnAbsentState(0, PresenceOf(u), null, null, null, "", S(u.ContactId), "", S(u.Name)));
            });
            On<AsnAbsentStateResetArgument>(Op.AbsentStateReset, (s, a) => { Me(s).Absent = null; PresenceChanged(Me(s)); return null; });
            On<AsnCustomNoteSetArgument>(Op.CustomNoteSet, (s, a) =>
            {
                Me(s).Note = T(a.customNote.u8sNote);
                PresenceChanged(Me(s));
                After(() =>
                {
                    var note = new AsnCustomNote(null, S(Me(s).ContactId), S(Me(s).Note), S(Me(s).Name));
                    foreach (Session x in Sessions(Me(s))) x.Push(Op.UpdateMyCustomNote, new AsnUpdateMyCustomNoteArgument(note));
                    foreach (Session x in Sessions().Where(x => x.OpenedContacts.Contains(Me(s).ContactId))) x.Push(Op.ContactCustomNoteChanged, note);
                });
                return null;
            });
            On<AsnSetClientIdleStateArgument>(Op.SetClientIdleState, (s, a) => { Me(s).Idle = a.iIdleState.mValue; PresenceChanged(Me(s)); return null; });
            On<AsnGetSettingsGlobalDynamicRightsArgument>(Op.GetSettingsGlobalDynamicRights, (s, a) =>
                new AsnGetSettingsGlobalDynamicRightsResult(new AsnUserDynamicRights(0, 0, 0x1, null, "*"), 0));
            On<AsnGetSettingsDynamicGroupRightsArgument>(Op.GetSettingsDynamicGroupRights, (s, a) =>
                new AsnGetSettingsDynamicGroupRightsResult(0, new AsnUserDynamicRightsList(Groups.Where(g => L(g.listUserDNs).Contains(Me(s).Name)).Select(g => g.asnGroupRightDetails).ToArray())));
            On<AsnGetSettingsDynamicRightsArgument>(Op.GetSettingsDynamicRights, (s, a) =>
                new AsnGetSettingsDynamicRightsResult(0, new AsnUserDynamicRightsList((ByContact(T(a.u8sContactID)) ?? Me(s)).Rights.ToArray())));
            On<AsnSetSettingsDynamicRightsArgument>(Op.SetSettingsDynamicRights, (s, a) =>
            {
                UCUser u = Me(s);
                u.Rights.Clear();
                u.Rights.AddRange(a.seqDynamicRightsList.elements);
                u.Challenges.RemoveAll(c => u.Rights.Any(r => T(r.u8sObjectID) == c));
                After(() => { foreach (Session x in Sessions(u)) x.Push(Op.SettingsDynamicRightsChanged, new AsnSettingsDynamicRightsChangedArgument(new AsnUserDynamicRightsList(u.Rights.ToArray()), S(u.ContactId))); });
                return null;
            });
            On<AsnRequestMyPresenceRightsChallengeArgument>(Op.RequestMyPresenceRightsChallenge, (s, a) =>
            {
                UCUser u = Me(s);
                After(() => s.Push(Op.MyPresenceRightsChallenge, new AsnMyPresenceRightsChallengeArgument(new AsnNetDatabaseContactList(u.Challenges.Select(c => ByContact(c)).Where(c => c != null).Select(Card).ToArray()))));
                return null;
            });

            // Contacts and contact status
            On<AsnFindContactsArgument>(Op.FindContacts, (s, a) =>
            {
                var found = Users.Values.Where(u => !Rejected(a.findOptions, u)).OrderBy(u => u.DisplayName).Select(Card);
                if (a.findOptions.iMaxNumEntries != null && a.findOptions.iMaxNumEntries.mValue > 0) found = found.Take((int)a.findOptions.iMaxNumEntries.mValue);
                return new AsnFindContactsResult(new AsnNetDatabaseContactList(found.ToArray()), new AsnNetDatabaseContactList());
            });
            On<AsnOpenContactsArgument>(Op.OpenContacts, (s, a) =>
            {
                var opened = new List<AsnContact>();
                foreach (var id in a.seqContactIDs.elements.Select(x => T(x.u8sContactID)))
                {
                    UCUser u = ByContact(id);
                    if (u == null) continue;
                    s.OpenedContacts.Add(u.ContactId);
                    opened.Add(ContactOf(u));
                    // A contact that grants no presence rights to the opener is asked for them.
                    if (!a.bDontRequestPermissions.mValue && u != Me(s) && !u.Rights.Any(r => T(r.u8sObjectID) == Me(s).ContactId) && !u.Challenges.Contains(Me(s).ContactId))
                    {
                        u.Challenges.Add(Me(s).ContactId);
                        After(() => { foreach (Session x in Sessions(u)) x.Push(Op.MyPresenceRightsChallenge, new AsnMyPresenceRightsChallengeArgument(new AsnNetDatabaseContactList(Card(Me(s))))); });
                    }
                }
                var p = Params(a.optionalParams);
                string completion;
                if (p.TryGetValue("CompletedEventID", out completion))
                    After(() => s.Push(Op.OperationComplete, new AsnOperationCompleteArgument(completion)));
                return new AsnOpenContactsResult(new AsnContactList(opened.ToArray()), Params("CompletedEventID", completion ?? ""));
            });
            On<AsnCloseContactsArgument>(Op.CloseContacts, (s, a) =>
            {
                int closed = a.seqContactIDs.elements.Count(x => s.OpenedContacts.Remove(T(x.u8sContactID)));
                return new AsnCloseContactsResult(closed, closed + " contacts closed");
            });
            // The large profile image always comes back empty here, for any contact, whereas the
            // real server returns the contact's stored image when it has one.
            On<AsnRequestLargeProfileImageArgument>(Op.RequestLargeProfileImage, (s, a) => new AsnRequestLargeProfileImageResult(0, null, new byte[0], ""));
            On<AsnContactStatusRequestArgument>(Op.ContactStatusRequest, (s, a) =>
            {
                var results = new List<AsnContactStatusResultEntry>();
                foreach (var r in a.request.elements)
                {
                    long search = r.iClientSearchID.mValue;
                    foreach (var gone in r.listDeactivateNotify == null ? new Asn1Integer[0] : r.listDeactivateNotify.elements)
                        if (s.StatusSearches.ContainsKey(search)) s.StatusSearches[search].RemoveAll(x => x.StartsWith(gone.mValue + "|"));
                    string value = r.listSearchParameter.elements.Select(p => T(p.u8sValue)).FirstOrDefault() ?? "";
                    UCUser u = ByContact(SIP(value)) ?? ByLine(value) ?? Users.Values.FirstOrDefault(x => x.Name.Equals(value, StringComparison.OrdinalIgnoreCase));
                    if (u == null) continue;
                    results.Add(new AsnContactStatusResultEntry(r.iClientRowID.mValue, search, PresenceOf(u), u.ContactId));
                    if (r.bActivateNotify.mValue)
                    {
                        if (!s.StatusSearches.ContainsKey(search)) s.StatusSearches[search] = new List<string>();
                        s.StatusSearches[search].Add(r.iClientRowID.mValue + "|" + u.ContactId);
                    }
                }
                return new AsnContactStatusRequestResult(results.Count, 0, new AsnContactStatusResultEntryList(results.ToArray()));
            });
            On<AsnContactSearchCloseArgument>(Op.ContactSearchClose, (s, a) => { s.StatusSearches.Remove(a.iClientSearchId.mValue); return null; });

            // Buddy list and favourites: the client's XML store with its revision
            On<AsnGetClientXMLContentArgument>(Op.GetClientXMLContent, (s, a) =>
            {
                if (Me(s).Content.osXMLContent == null || Me(s).Content.osXMLContent.mValue.Length == 0)
                    throw new Refusal(-42, "No client content stored yet", Params("FileErrorCode", 0));
                return new AsnGetClientXMLContentResult(Me(s).Content);
            });
            On<AsnSetClientXMLContentArgument>(Op.SetClientXMLContent, (s, a) =>
            {
                UCUser u = Me(s);
                u.Content = a.content;
                string revision = (++u.ContentRevision).ToString();
                After(() => { foreach (Session x in Sessions(u).Where(x => x != s)) x.Push(Op.MyUpdateClientContent, new AsnMyUpdateClientContentArgument(null, revision)); });
                return new AsnSetClientXMLContentResult(Params("NewClientContentRevision", revision));
            });

            // Journal
            On<AsnGetJournalEntriesArgument>(Op.GetJournalEntries, (s, a) => new AsnGetJournalEntriesResult(new AsnNetDatabaseJournalList(FindJournal(s, a.findOptions).ToArray())));
            On<AsnGetJournalEntriesCountArgument>(Op.GetJournalEntriesCount, (s, a) => new AsnGetJournalEntriesCountResult(FindJournal(s, a.findOptions).Count()));
            On<AsnGetOfflineJournalArgument>(Op.GetOfflineJournal, (s, a) =>
            {
                var list = Me(s).Journal.Where(j => a.iMaxDays.mValue <= 0 || j.stStartTime.mValue >= Now - a.iMaxDays.mValue).ToArray();
                if (a.iSetReadFlag.mValue != 0) foreach (var j in list) j.iReadFlag = new Asn1Integer(1);
                return new AsnGetOfflineJournalResult(new AsnNetDatabaseJournalList(list));
            });
            On<AsnJournalEntryGetArgument>(Op.JournalEntryGet, (s, a) =>
                new AsnJournalEntryGetResult(Me(s).Journal.FirstOrDefault(j => T(j.u8sConnectionID) == T(a.u8sJournalEntryId)) ?? throw Fail(3, "Unknown journal entry")));
            On<AsnUpdateJournalMemoArgument>(Op.UpdateJournalMemo, (s, a) => { ForJournal(s, a.journalList, j => j.u8sMemo = S(T(a.u8sMemoText))); return null; });
            On<AsnUpdateJournalSubjectArgument>(Op.UpdateJournalSubject, (s, a) => { ForJournal(s, a.journalList, j => j.u8sSubject = S(T(a.u8sSubject))); return null; });
            On<AsnUpdateJournalReadFlagArgument>(Op.UpdateJournalReadFlag, (s, a) => { ForJournal(s, a.journalList, j => j.iReadFlag = new Asn1Integer(a.bFlag.mValue ? 1 : 0)); return null; });
            On<AsnMarkAllJournalEntriesAsReadArgument>(Op.MarkAllJournalEntriesAsRead, (s, a) => { foreach (var j in Me(s).Journal) j.iReadFlag = new Asn1Integer(1); return null; });
            On<AsnDeleteJournalEntriesArgument>(Op.DeleteJournalEntries, (s, a) =>
            {
                var ids = L(a.journalList);
                foreach (var j in Me(s).Journal.Where(j => ids.Contains(T(j.u8sConnectionID))).ToList())
                {
                    Me(s).Journal.Remove(j);
                    After(() => s.Push(Op.JournalEntryChanged, new AsnJournalEntryChangedArgument(3, j)));
                }
                return null;
            });
            On<AsnUpdateCallAndJournalContactAndNumberArgument>(Op.UpdateCallAndJournalContactAndNumber, (s, a) =>
            {
                ForJournal(s, L(new[] { T(a.u8sJournalEntryID) }), j => { j.u8sRemoteNumberSC = S(T(a.u8sRemoteNumberSC)); if (a.contact != null) j.u8sSubject = a.contact.u8sDisplayName; });
                return null;
            });

            // CTI lines
            On<AsnCtiEnumPhoneLinesArgument>(Op.CtiEnumPhoneLines, (s, a) =>
            {
                var lines = a.iTypeOfLines.mValue == 0 ? new[] { Me(s) } : Users.Values.Where(u => u.Line.Length > 0).ToArray();
                return new AsnCtiEnumPhoneLinesResult(new AsnCtiLineInfoList(lines.Select(u => new AsnCtiLineInfo(Params("LineOwner", u.Name, "Features", 0x1 | 0x2 | 0x4 | 0x20), u.Line)).ToArray()));
            });
            On<AsnCtiLineMonitorStartArgument>(Op.CtiLineMonitorStart, (s, a) =>
            {
                UCUser u = ByLine(T(a.u8sLinePhoneNumber)) ?? throw Fail(3, "Invalid line");
                string id = NewId("mon-");
                s.Monitors[id] = u.Line;
                return new AsnCtiLineMonitorStartResult(id);
            });
            On<AsnCtiLineMonitorStopArgument>(Op.CtiLineMonitorStop, (s, a) => { if (!s.Monitors.Remove(T(a.u8sMonitorCrossRefId))) throw Fail(3, "Unknown monitor"); return null; });
            On<AsnCtiSnapshotPhoneLineArgument>(Op.CtiSnapshotPhoneLine, (s, a) =>
            {
                UCUser u = ByLine(T(a.u8sLinePhoneNumber)) ?? throw Fail(3, "Invalid line");
                return new AsnCtiSnapshotPhoneLineResult(u.DoNotDisturb ? 1 : 0, new AsnCtiLineInfo(null, u.Line), null, u.RemoteOffice,
                    new AsnCtiCallInformationList(u.Calls.Select(CallInfo).ToArray()), new AsnLineForwardList(u.Forwards.ToArray()));
            });
            On<AsnCtiMakeCallArgument>(Op.CtiMakeCall, (s, a) =>
            {
                UCUser from = ByLine(T(a.u8sFromLinePhoneNumber)) ?? Me(s);
                if (T(a.u8sToPhoneNumber).Length == 0) throw Fail(1, "No number");
                return new AsnCtiMakeCallResult(Dial(from, T(a.u8sToPhoneNumber)).Id);
            });
            On<AsnCtiAnswerCallArgument>(Op.CtiAnswerCall, (s, a) =>
            {
                UCCall c = Call(s, T(a.u8sConnectionId));
                if (c.State != 0x2) throw Fail(5, "The call is not offered");
                Connect(c);
                return null;
            });
            On<AsnCtiDropCallArgument>(Op.CtiDropCall, (s, a) => { Drop(Call(s, T(a.u8sConnectionId))); return null; });
            On<AsnCtiHoldArgument>(Op.CtiHold, (s, a) => { SetState(Call(s, T(a.u8sConnectionID)), a.bHold.mValue ? 0x80 : 0x20, a.bHold.mValue ? 5 : 3); return null; });
            On<AsnCtiSwapHoldArgument>(Op.CtiSwapHold, (s, a) =>
            {
                UCCall c = Call(s, T(a.u8sConnectionId));
                foreach (UCCall x in ByLine(c.Line).Calls.Where(x => x.State == 0x20 || x.State == 0x80).ToList())
                    SetState(x, x.State == 0x20 ? 0x80 : 0x20, x.State == 0x20 ? 5 : 3);
                return null;
            });
            On<AsnCtiDialDigitsArgument>(Op.CtiDialDigits, (s, a) => { UCCall c = Call(s, T(a.u8sConnectionID)); c.Digits += T(a.u8sDigits); Notify(c, 15); return null; });
            On<AsnCtiRedirectCallArgument>(Op.CtiRedirectCall, (s, a) =>
            {
                UCCall c = Call(s, T(a.u8sConnectionID));
                UCUser to = ByLine(T(a.u8sRedirectToNumber)) ?? throw Fail(3, "Unknown destination");
                ByLine(c.Line).Calls.Remove(c);
                SetState(c, 0x1, 12);
                var r = new UCCall { Id = c.Id, Line = to.Line, Remote = c.Remote, State = 0x2, Peer = c.Peer };
                if (c.Peer != null) { c.Peer.Peer = r; c.Peer.Remote = to.Line; }
                to.Calls.Add(r);
                SetState(r, 0x2, 0);
                return null;
            });
            On<AsnCtiPickupCallArgument>(Op.CtiPickupCall, (s, a) =>
            {
                UCCall c = Call(s, T(a.u8sConnectionID));
                UCUser to = ByLine(T(a.u8sLinePhoneNumber)) ?? Me(s);
                ByLine(c.Line).Calls.Remove(c);
                SetState(c, 0x1, 12);
                var r = new UCCall { Id = c.Id, Line = to.Line, Remote = c.Remote, Peer = c.Peer };
                if (c.Peer != null) { c.Peer.Peer = r; c.Peer.Remote = to.Line; }
                to.Calls.Add(r);
                Connect(r);
                return null;
            });
            On<AsnCtiSetupConferenceArgument>(Op.CtiSetupConference, (s, a) =>
            {
                UCCall c = Call(s, T(a.u8sConnectionID));
                SetState(c, 0x80, 5);
                UCCall consult = Dial(ByLine(c.Line), T(a.u8sToNumber));
                consult.Conference = c.Id;
                return null;
            });
            Func<Session, string, string, bool, Asn1Type> join = (s, id1, id2, conference) =>
            {
                UCCall c1 = Call(s, id1), c2 = Call(s, id2);
                UCUser owner = ByLine(c1.Line);
                if (!conference)
                {
                    // Transfer: the two remote parties are joined, this line leaves both calls.
                    if (c1.Peer != null && c2.Peer != null) { c1.Peer.Peer = c2.Peer; c2.Peer.Peer = c1.Peer; c1.Peer.Remote = c2.Remote; c2.Peer.Remote = c1.Remote; SetState(c1.Peer, 0x20, 6); SetState(c2.Peer, 0x20, 6); }
                    c1.Peer = c2.Peer = null;
                    Drop(c1); Drop(c2);
                    return null;
                }
                string conf = NewId("conf-");
                foreach (UCCall c in new[] { c1, c2 }) { c.Conference = conf; SetState(c, 0x40, 4); }
                var ctrl = new UCCall { Id = conf, Line = owner.Line, Remote = "", State = 0x20, Conference = conf };
                NotifyLine(owner.Line, m => new AsnCtiNotifyConferenceCreatedArgument(CallInfo(ctrl), new AsnCtiCallInformationList(CallInfo(c1), CallInfo(c2)), null, m, owner.Line), Op.CtiNotifyConferenceCreated);
                return null;
            };
            On<AsnCtiConferenceArgument>(Op.CtiConference, (s, a) => join(s, T(a.u8sConnectionId1), T(a.u8sConnectionId2), true));
            On<AsnCtiMergeCallsArgument>(Op.CtiMergeCalls, (s, a) => join(s, T(a.u8sConnectionId1), T(a.u8sConnectionId2), false));
            On<AsnCtiCompleteCallArgument>(Op.CtiCompleteCall, (s, a) =>
            {
                UCCall c = Call(s, T(a.u8sConnectionId));
                UCCall first = ByLine(c.Line).Calls.FirstOrDefault(x => x.Id == c.Conference) ?? throw Fail(5, "No conference set up for this call");
                return join(s, first.Id, c.Id, true);
            });
            On<AsnCtiStartCallRecordingArgument>(Op.CtiStartCallRecording, (s, a) => { UCCall c = Call(s, T(a.u8sConnectionId)); c.Recording = true; Notify(c, 15); return null; });
            On<AsnCtiStopCallRecordingArgument>(Op.CtiStopCallRecording, (s, a) => { UCCall c = Call(s, T(a.u8sConnectionId)); c.Recording = false; Notify(c, 15); return null; });
            On<AsnCtiSetForwardArgument>(Op.CtiSetForward, (s, a) =>
            {
                UCUser u = ByLine(T(a.u8sLinePhoneNumber)) ?? throw Fail(3, "Invalid line");
                var p = Params(a.optionalParams);
                long mode = p.ContainsKey("ForwardMode") ? long.Parse(p["ForwardMode"]) : 1;
                u.Forwards.RemoveAll(f => f.iForwardMode.mValue == mode);
                u.Forwards.Add(Complete(new AsnLineForward { iForwardMode = new Asn1Integer(mode), iInternalID = new Asn1Integer(u.Forwards.Count + 1), u8sDestination = S(T(a.u8sForwardToNumber)) }));
                ForwardChanged(u);
                return null;
            });
            On<AsnCtiRemoveForwardArgument>(Op.CtiRemoveForward, (s, a) =>
            {
                UCUser u = ByLine(T(a.u8sLinePhoneNumber)) ?? throw Fail(3, "Invalid line");
                var p = Params(a.optionalParams);
                u.Forwards.RemoveAll(f => !p.ContainsKey("ForwardMode") || f.iForwardMode.mValue.ToString() == p["ForwardMode"]);
                ForwardChanged(u);
                return null;
            });
            On<AsnCtiLineSetDoNotDisturbArgument>(Op.CtiLineSetDoNotDisturb, (s, a) =>
            {
                UCUser u = ByLine(T(a.u8sLinePhoneNumber)) ?? throw Fail(3, "Invalid line");
                u.DoNotDisturb = a.bSwitch.mValue;
                NotifyLine(u.Line, m => new AsnCtiNotifyLineDoNotDisturbChangedArgument(u.DoNotDisturb ? 1 : 0, null, u.Line, m), Op.CtiNotifyLineDoNotDisturbChanged);
                PresenceChanged(u);
                return null;
            });
            On<AsnCtiLineSetRemoteOfficeArgument>(Op.CtiLineSetRemoteOffice, (s, a) =>
            {
                UCUser u = ByLine(T(a.u8sLinePhoneNumber)) ?? throw Fail(3, "Invalid line");
                u.RemoteOffice = Complete(a.remoteOfficeState);
                NotifyLine(u.Line, m => new AsnCtiNotifyLineRemoteOfficeChangedArgument(null, u.RemoteOffice, u.Line, m), Op.CtiNotifyLineRemoteOfficeChanged);
                return null;
            });
            On<AsnGetLocationInformationArgument>(Op.GetLocationInformation, (s, a) => new AsnGetLocationInformationResult { iCountryID = Location.iCountryID,
                u8sLocationID = a.u8sLocationID, u8sCountryCode = Location.u8sCountryCode, u8sInternationalPrefix = Location.u8sInternationalPrefix, u8sNationalPrefix = Location.u8sNationalPrefix });
            On<AsnGetLocationInformationArgument>(Op.GetLocationInformation2, (s, a) => new AsnGetLocationInformation2Result(Location));

            // Tasks, appointments, activities
            On<AsnTaskAddEntryArgument>(Op.TaskAddEntry, (s, a) =>
            {
                var t = Complete(a.task);
                t.u8sTaskID = S(NewId("task-"));
                if (T(t.u8sOwner).Length == 0 || !Users.ContainsKey(T(t.u8sOwner))) t.u8sOwner = S(Me(s).Name);
                Users[T(t.u8sOwner)].Tasks.Add(t);
                TasksChanged(Op.TaskItemsAdded, new[] { t });
                return new AsnTaskAddEntryResult(0, t.u8sTaskID);
            });
            On<AsnTaskGetEntriesArgument>(Op.TaskGetEntries, (s, a) => new AsnTaskGetEntriesResult(new AsnNetDatabaseTaskList(FindTasks(s, a.findOptions).ToArray())));
            On<AsnGetTaskEntryCountArgument>(Op.GetTaskEntryCount, (s, a) => new AsnGetTaskEntryCountResult(FindTasks(s, a.findOptions).Count()));
            On<AsnTaskModifyEntriesArgument>(Op.TaskModifyEntries, (s, a) =>
            {
                foreach (var t in a.tasks.elements)
                    foreach (UCUser u in Users.Values)
                        for (int i = 0; i < u.Tasks.Count; i++)
                            if (T(u.Tasks[i].u8sTaskID) == T(t.u8sTaskID)) { t.u8sOwner = u.Tasks[i].u8sOwner; u.Tasks[i] = Complete(t); }
                TasksChanged(Op.TaskItemsModified, Tasks(L(a.tasks.elements.Select(t => T(t.u8sTaskID)))));
                return null;
            });
            On<AsnTaskRemoveEntriesArgument>(Op.TaskRemoveEntries, (s, a) =>
            {
                var gone = Tasks(a.u8slistTaskIDs).ToList();
                foreach (UCUser u in Users.Values) u.Tasks.RemoveAll(gone.Contains);
                TasksChanged(Op.TaskItemsRemoved, gone);
                return null;
            });
            On<AsnTaskSetEntriesStateArgument>(Op.TaskSetEntriesState, (s, a) =>
            {
                foreach (var t in Tasks(a.u8slistTaskIDs)) t.iState = a.iState;
                TasksChanged(Op.TaskItemsModified, Tasks(a.u8slistTaskIDs));
                return null;
            });
            On<AsnTaskSetEntriesReminderArgument>(Op.TaskSetEntriesReminder, (s, a) =>
            {
                foreach (var t in Tasks(a.u8slistTaskIDs)) { t.bReminderActive = a.bReminderActive; t.stReminderTime = a.stReminderTime ?? new AsnSystemTime(0); }
                TasksChanged(Op.TaskItemsModified, Tasks(a.u8slistTaskIDs));
                return null;
            });
            On<AsnTaskDelegateEntriesArgument>(Op.TaskDelegateEntries, (s, a) =>
            {
                var owners = L(a.u8slistOwners);
                UCUser to = owners.Select(o => Users.ContainsKey(o) ? Users[o] : null).FirstOrDefault(u => u != null) ?? throw Fail(3, "Unknown owner");
                var moved = Tasks(a.u8slistTaskIDs).ToList();
                foreach (UCUser u in Users.Values) u.Tasks.RemoveAll(moved.Contains);
                TasksChanged(Op.TaskItemsRemoved, moved);
                foreach (var t in moved) { t.u8sOwner = S(to.Name); to.Tasks.Add(t); }
                TasksChanged(Op.TaskItemsAdded, moved);
                return null;
            });
            On<AsnAppointmentSetEntryArgument>(Op.AppointmentSetEntry, (s, a) => { SetAppointments(s, T(a.appointment.u8sOwner), "", new[] { a.appointment }, false); return null; });
            On<AsnAppointmentSetEntryListArgument>(Op.AppointmentSetEntryList, (s, a) => { SetAppointments(s, T(a.u8sOwner), T(a.u8sDatasource), a.appointmentList.elements, true); return null; });
            On<AsnAppointmentSetSeriesEntriesListArgument>(Op.AppointmentSetSeriesEntriesList, (s, a) => { SetAppointments(s, T(a.u8sOwner), T(a.u8sDataSource), a.appointmentList.elements, true); return null; });
            On<AsnAppointmentRemoveEntryArgument>(Op.AppointmentRemoveEntry, (s, a) =>
            {
                foreach (UCUser u in Users.Values)
                    if (u.Appointments.RemoveAll(x => T(x.u8sEntryID) == T(a.u8sEntryID)) > 0) AppointmentsChanged(u);
                return null;
            });
            On<AsnAppointmentGetAllEntriesForUserArgument>(Op.AppointmentGetAllEntriesForUser, (s, a) => new AsnAppointmentGetAllEntriesForUserResult(new SEQAppointmentList(Owner(s, T(a.u8sOwner)).Appointments.ToArray())));
            On<AsnAppointmentGetActualEntryForUserArgument>(Op.AppointmentGetActualEntrysForUser, (s, a) => new AsnAppointmentGetActualEntryForUserResult(new SEQAppointmentList(Current(Owner(s, T(a.u8sOwner))).ToArray())));
            On<AsnActivitySourceRegisterArgument>(Op.ActivitySourceRegister, (s, a) => { ActivitySources.Add(s.ActivitySource = T(a.u8sActivitySourceUID)); return null; });
            On<AsnActivitySourceUnregisterArgument>(Op.ActivitySourceUnregister, (s, a) => { ActivitySources.Remove(T(a.u8sActivitySourceUID)); s.ActivitySource = null; return null; });
            On<AsnActivitiesSetEntryListArgument>(Op.ActivitiesSetEntryList, (s, a) =>
            {
                var ids = a.activityList.elements.Select(x => T(x.u8sId)).ToList();
                Activities.RemoveAll(x => ids.Contains(T(x.u8sId)));
                if (a.iOperation.mValue != 2) Activities.AddRange(a.activityList.elements.Select(Complete));
                return null;
            });
            On<AsnSetActivityContentPushArgument>(Op.SetActivityContentPush, (s, a) =>
            {
                string source = T(a.u8sActivitySourceUID).Length > 0 ? T(a.u8sActivitySourceUID) : s.ActivitySource;
                if (source == null || !ActivitySources.Contains(source)) throw Fail(3, "Not registered as an activity source");
                UCUser to = ByContact(SIP(T(a.u8sTo))) ?? throw Fail(3, "Unknown receiver");
                After(() => { foreach (Session x in Sessions(to)) x.Push(Op.ActivitySourceContentPush, new AsnGetActivityContentPushArgument(T(a.u8sMIMEType), "data:" + T(a.u8sMIMEType) + ";base64," + Convert.ToBase64String(a.osData.mValue), source)); });
                return null;
            });

            // AV call signalling and STUN/TURN
            On<AsnAVMakeCallArgument>(Op.AVMakeCall, (s, a) =>
            {
                UCUser to = ByContact(SIP(T(a.u8sUriTo))) ?? throw Fail(3, "Unknown callee");
                if (Sessions(to).Count == 0) throw Fail(4, "Callee is not logged on");
                string call = NewId("av-"), endpoint = NewId("ep-");
                After(() => { foreach (Session x in Sessions(to)) x.Push(Op.AVNewCall, new AsnAVNewCallArgument(new AsnAVCallAndConnectionID(call, endpoint), a.callType, new AsnAVEndpointID(1, S(endpoint)), a.newCallParams, null, a.u8sBody, a.u8sContentType, S(Me(s).ContactId), a.u8sUriTo)); });
                return new AsnAVMakeCallResult(new AsnAVCallAndConnectionID(call, endpoint));
            });
            Func<Session, Asn1UTF8String, Op, Asn1Type, Asn1Type> relay = (s, to, op, arg) =>
            {
                UCUser u = ByContact(SIP(T(to)));
                if (u != null) After(() => { foreach (Session x in Sessions(u).Where(x => x != s)) x.Push(op, arg); });
                return null;
            };
            On<AsnAVAlertArgument>(Op.AVAlert, (s, a) => relay(s, a.u8sUriTo, Op.AVAlert, a));
            On<AsnAVConnectArgument>(Op.AVConnect, (s, a) => relay(s, a.u8sUriTo, Op.AVConnect, a));
            On<AsnAVCallMessageArgument>(Op.AVCallMessage, (s, a) => relay(s, a.u8sUriTo, Op.AVCallMessage, a));
            On<AsnAVCallStateChangedArgument>(Op.AVCallStateChanged, (s, a) => relay(s, a.u8sUriTo, Op.AVCallStateChanged, a));
            On<AsnAVDropCallArgument>(Op.AVDropCall, (s, a) => { foreach (Session x in Sessions().Where(x => x != s)) After(() => x.Push(Op.AVDropCall, a)); return null; });
            On<AsnRequestSTUNandTURNArgument>(Op.RequestSTUNandTURN, (s, a) =>
            {
                After(() => s.Push(Op.STUNandTURNConfigChanged, new AsnSTUNandTURNConfigChangedArgument(new AsnConfigSTUNandTURNList(Stun))));
                return null;
            });

            // Chat conversations
            On<AsnConversationStatusArgument>(Op.ConversationStatus, (s, a) =>
            {
                foreach (var st in a.statusList.elements)
                {
                    string id = T(st.u8sConversationID);
                    long ev = st.iStatusEvent.mValue;
                    if (ev == 5 && !Chats.ContainsKey(id))   // CREATE
                        Chats[id] = Tuple.Create(new[] { Complete(st.senderParty) }.Concat(st.receiverParties.elements.Select(Complete)).ToList(), new List<AsnConversationMessage>(), new HashSet<string>());
                    Chat(s, id, c =>
                    {
                        if (ev == 13) foreach (var m in L(st.u8slistIDs)) c.Item3.Add(Me(s).ContactId + "|" + m);                        // MESSAGEREAD
                        if (ev == 3) foreach (var m in c.Item2) c.Item3.Add(Me(s).ContactId + "|" + T(m.u8sMessageID));                 // CONVERSATIONSREAD
                        if (ev == 8) c.Item1.RemoveAll(p => T(p.u8sContactID) == Me(s).ContactId);                                      // LEAVE
                        if (ev == 7 && !c.Item1.Any(p => T(p.u8sContactID) == Me(s).ContactId)) c.Item1.Add(Complete(st.senderParty)); // ENTER
                    }, Op.ConversationStatus, new AsnConversationStatusArgument(new AsnConversationStatusList(Complete(st))));
                    if (ev == 18) Chats.Remove(id);                                                                                    // CONVERSATIONSDELETE
                }
                return null;
            });
            On<AsnConversationMessage>(Op.ConversationMessage, (s, a) =>
            {
                a.stTimeSent = new AsnSystemTime(Now);
                if (T(a.u8sMessageID).Length == 0) a.u8sMessageID = S(NewId("msg-"));
                Chat(s, T(a.u8sConversationID), c => c.Item2.Add(Complete(a)), Op.ConversationMessage, a);
                return null;
            });
            On<AsnConversationGetLogArgument>(Op.ConversationGetLog, (s, a) =>
            {
                var ids = L(a.filter.u8slistConversationIDs);
                var logs = MyChats(Me(s)).Where(id => ids.Count == 0 || ids.Contains(id)).Select(id => Log(Me(s), id, a.bOverviewOnly.mValue));
                if (a.filter.bOnlyUnread != null && a.filter.bOnlyUnread.mValue) logs = logs.Where(l => l.iUnreadMessages.mValue > 0);
                return new AsnConversationGetLogResult(new AsnConversationLogList(logs.ToArray()));
            });
            On<AsnConversationGetUnreadArgument>(Op.ConversationGetUnread, (s, a) =>
            {
                var logs = MyChats(Me(s)).Select(id => Log(Me(s), id, true)).Where(l => l.iUnreadMessages.mValue > 0).ToList();
                return new AsnConversationGetUnreadResult(logs.Sum(l => l.iUnreadMessages.mValue), L(logs.Select(l => T(l.u8sConversationID))));
            });

            // Capabilities, server settings, licences, push
            On<AsnSetClientCapabilitiesArgument>(Op.SetClientCapabilities, (s, a) =>
            {
                Me(s).Capabilities = a.osXMLContent.mValue;
                var changed = new AsnClientCapabilitiesChangedArgument(new AsnClientCapabilitiesList(new AsnClientCapabilities(null, a.osXMLContent, S(Me(s).ContactId))));
                After(() => { foreach (Session x in Sessions().Where(x => x != s && x.OpenedContacts.Contains(Me(s).ContactId))) x.Push(Op.ClientCapabilitiesChanged, changed); });
                return null;
            });
            On<AsnClientCapabilitiesChangedArgument>(Op.ClientCapabilitiesChanged, (s, a) => null);
            On<AsnGetClientCapabilitiesArgument>(Op.GetClientCapabilities, (s, a) => new AsnGetClientCapabilitiesResult(new AsnClientCapabilitiesEntryList(
                L(a.u8slistContactIDs).Select(id => ByContact(SIP(id))).Where(u => u != null).Select(u => new AsnClientCapabilitiesEntry(null, new Asn1OctetString(u.Capabilities), S(u.ContactId))).ToArray())));
            On<AsnGetLicensedFeatureCountArgument>(Op.GetLicensedFeatureCount, (s, a) => new AsnGetLicensedFeatureCountResult(Licences));
            On<AsnGetMetaSettingsArgument>(Op.GetMetaSettings, (s, a) => new AsnGetMetaSettingsResult(MetaSettings));
            On<AsnGetMetaSettingsArgument>(Op.GetMetaPhoneBooksSettings, (s, a) => new AsnGetMetaSettingsResult(PhoneBookSettings));
            On<AsnAppsRegisterPushArgument>(Op.AppsRegisterPush, (s, a) =>
            {
                string device = T(a.u8sDeviceID);
                Me(s).PushRegistrations.RemoveAll(p => p.StartsWith(device + "|"));
                if (a.iRegisterType.mValue != 0) Me(s).PushRegistrations.Add(device + "|" + T(a.u8sPushChannelID) + "|" + T(a.u8sPushID));
                return null;
            });

            // Admin
            On<AsnAdminLoginArgument>(Op.AdminLogin, (s, a) =>
            {
                string password;
                bool ok = Admins.TryGetValue(T(a.u8sAdminUsername), out password) && a.adminPassword != null && T((Asn1UTF8String)a.adminPassword.GetElement()) == password;
                s.IsAdmin = ok;
                return new AsnAdminLoginResult(new AsnAdminLoginResult_resultEnum(ok ? 0 : 1));
            });
            On<AsnAdminGetUserProfilesArgument>(Op.AdminGetUserProfiles, (s, a) => new AsnAdminGetUserProfilesResult(new AsnUserProfileList(
                Users.Values.Where(u => !u.Anonymous && (a.iFilterOnlineState.mValue == 0 || (a.iFilterOnlineState.mValue == 1) == (Sessions(u).Count > 0))).Select(Profile).ToArray())));
            On<AsnAdminGetUserProfileArgument>(Op.AdminGetUserProfile, (s, a) =>
            {
                string id = T((Asn1UTF8String)a.identifier.GetElement());
                UCUser u = Users.Values.FirstOrDefault(x => x.Name.Equals(id, StringComparison.OrdinalIgnoreCase) || x.ContactId.Equals(SIP(id), StringComparison.OrdinalIgnoreCase)) ?? throw Fail(3, "Unknown user");
                return new AsnAdminGetUserProfileResult(Profile(u));
            });
            On<AsnAdminAddUserProfileArgument>(Op.AdminAddUserProfile, (s, a) =>
            {
                var p = a.userProfile;
                if (Users.ContainsKey(T(p.u8sUserName))) throw Fail(6, "User exists");
                UCUser u = AddUser(T(p.u8sUserName), T(p.u8sPassword), p.asnUserContact != null && T(p.asnUserContact.u8sDisplayName).Length > 0 ? T(p.asnUserContact.u8sDisplayName) : T(p.u8sUserName), T(p.u8sPhoneNumber));
                if (T(p.u8sSIPURI).Length > 0) u.ContactId = SIP(T(p.u8sSIPURI));
                return null;
            });
            On<AsnAdminRemoveUserProfileArgument>(Op.AdminRemoveUserProfile, (s, a) => { if (!Users.Remove(T(a.userProfile.u8sUserName))) throw Fail(3, "Unknown user"); return null; });
            On<AsnAdminFindGroupProfilesArgument>(Op.AdminFindGroupProfiles, (s, a) =>
            {
                // Filters: 0 enabled groups, 1 all, 2 by DN path, 3 by name, 4 by object GUID.
                string v = T(a.u8sStringParameter);
                long f = a.iSearchFilter.mValue;
                return new AsnAdminFindGroupProfilesResult(new AsnGroupProfileList(Groups.Where(g => f == 1 || (f == 0 && g.iEnabled.mValue != 0)
                    || (f == 2 && T(g.u8sDNPath) == v) || (f == 3 && T(g.u8sGroupName) == v) || (f == 4 && T(g.u8sobjectGUID) == v)).ToArray()));
            });
            Func<AsnGroupProfile, int> group = g => Groups.FindIndex(x => T(x.u8sobjectGUID) == T(g.u8sobjectGUID));
            On<AsnAdminAddGroupProfileArgument>(Op.AdminAddGroupProfile, (s, a) =>
            {
                var g = Complete(a.groupProfile);
                if (T(g.u8sobjectGUID).Length == 0) g.u8sobjectGUID = S(Guid.NewGuid().ToString());
                if (group(g) >= 0 || Groups.Any(x => T(x.u8sGroupName) == T(g.u8sGroupName))) throw Fail(6, "Group exists");
                Groups.Add(g);
                return null;
            });
            On<AsnAdminSetGroupProfileArgument>(Op.AdminSetGroupProfile, (s, a) =>
            {
                int i = group(a.groupProfile);
                if (i < 0) throw Fail(3, "Unknown group");
                Groups[i] = Complete(a.groupProfile);
                return null;
            });
            On<AsnAdminRemoveGroupProfileArgument>(Op.AdminRemoveGroupProfile, (s, a) =>
            {
                int i = group(a.groupProfile);
                if (i < 0) throw Fail(3, "Unknown group");
                Groups.RemoveAt(i);
                return null;
            });
            On<AsnGetUserManagerSettingsArgument>(Op.GetUserManagerSettings, (s, a) => UserManagerSettings);
            On<AsnGetDatabaseManagerSettingsArgument>(Op.GetDatabaseManagerSettings, (s, a) => DatabaseSettings);
            On<AsnMobileRegisterDeviceArgument>(Op.MobileRegisterDevice, (s, a) => { MobileDevices.Add(T(a.u8sDeviceIMEI) + "|" + T(a.u8sDevicePhoneNumber) + "|" + T(a.u8sGroupName)); return null; });
        }

        private static string SIP(string id)
        {
            return id.StartsWith("sip:", StringComparison.OrdinalIgnoreCase) || id.IndexOf('@') < 0 ? id : "sip:" + id;
        }

        private UCUser Owner(Session s, string name)
        {
            return name.Length == 0 ? Me(s) : Users.ContainsKey(name) ? Users[name] : ByContact(SIP(name)) ?? throw Fail(3, "Unknown owner");
        }

        private void SetAppointments(Session s, string owner, string source, IEnumerable<AsnAppointmentEntry> list, bool replaceSource)
        {
            UCUser u = Owner(s, owner);
            if (replaceSource) u.Appointments.RemoveAll(x => T(x.u8sDataSource) == source);
            foreach (var e in list)
            {
                if (T(e.u8sEntryID).Length == 0) e.u8sEntryID = S(NewId("apt-"));
                e.u8sOwner = S(u.Name);
                if (e.u8sDataSource == null || T(e.u8sDataSource).Length == 0) e.u8sDataSource = S(source);
                u.Appointments.RemoveAll(x => T(x.u8sEntryID) == T(e.u8sEntryID));
                u.Appointments.Add(Complete(e));
            }
            AppointmentsChanged(u);
        }

        private void AppointmentsChanged(UCUser u)
        {
            PresenceChanged(u);
            After(() =>
            {
                var arg = new AsnUpdateMyAppointmentArgument(Current(u).FirstOrDefault() ?? new AsnAppointmentEntry { bIsValid = new Asn1Boolean(false) }, PresenceOf(u), null, new SEQAppointmentList(Current(u).ToArray()), S(u.ContactId));
                foreach (Session x in Sessions(u)) x.Push(Op.UpdateMyAppointment, arg);
            });
        }

        private void ForwardChanged(UCUser u)
        {
            NotifyLine(u.Line, m => new AsnCtiNotifyLineForwardingChangedArgument(null, new AsnLineForwardList(u.Forwards.ToArray()), u.Line, m), Op.CtiNotifyLineForwardingChanged);
            After(() =>
            {
                foreach (Session x in Sessions(u)) x.Push(Op.UpdateMyPhoneForwardState, new AsnUpdateMyPhoneForwardStateArgument(PresenceOf(u), new AsnLineForwardList(u.Forwards.ToArray()), S(u.ContactId), S(u.Line)));
            });
        }
    }
}
