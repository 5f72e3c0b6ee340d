/*
 * Tests a shared common library with these areas: colon-separated server address strings, SIP
 * address checks, network address validation, lookup and port probing, string and general
 * extension methods, registry-backed settings, timed locks, thread-lock dumps and NLog file target
 * setup. Several tests touch machine state such as HKLM and HKCU keys, temp directories, static
 * EUcThreadLock settings, the global NLog configuration and a loopback listener. Most of them undo
 * that state in finally blocks or using statements. Registry and directory names carry a fresh
 * Guid so that repeated runs do not collide.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using Jallavik.Shared.Common;
using Jallavik.Shared.Common.Threading;
using Microsoft.Win32;
using Xunit;

namespace JallavikSharedCommon.Tests
{
    /// <summary>
    /// Round-trips UCAddressInformation through its five colon-separated fields and checks how
    /// SIPManager recognises and normalises addresses.
    /// </summary>
    public class AddressAndSipTests
    {
        [Fact]
        public void UCAddressInformation_ParsedAndPrinted()
        {
            var address = new UCAddressInformation();
            // The fields are, in order, presence domain, host name, port, IP address and address
            // family; the trailing 2 parses to AddressFamily.InterNetwork, whose enum value is 2,
            // and ToString rebuilds the identical string.
            Assert.True(address.UCAddressInformationFromString("example.com:ucsrv.example.com:7225:127.0.0.1:2"));
            Assert.Equal("example.com", address.sPresenceDomain);
            Assert.Equal("ucsrv.example.com", address.sHostName);
            Assert.Equal(7225, address.iPort);
            Assert.Equal("127.0.0.1", address.sIPAddress);
            Assert.Equal(AddressFamily.InterNetwork, address.eAddressFamily);
            Assert.True(address.bIsValid);
            Assert.Equal("example.com:ucsrv.example.com:7225:127.0.0.1:2", address.ToString());

            var ipv6 = new UCAddressInformation();
            // Empty fields are accepted, the bracketed IPv6 literal is kept with its brackets, and
            // the empty port falls back to 7222.
            Assert.True(ipv6.UCAddressInformationFromString("::ucsrv:::[::1]:23"));
            Assert.Equal(7222, ipv6.iPort);                  // empty port: default
            Assert.Equal("[::1]", ipv6.sIPAddress);

            // A failed parse returns false and leaves the fields set by the constructor as they
            // were.
            var untouched = new UCAddressInformation("host", 1);
            Assert.False(untouched.UCAddressInformationFromString("no colons here"));
            Assert.Equal("host", untouched.sHostName);
        }

        [Fact]
        public void UCAddressInformation_ResolvedAddressesReadBack()
        {
            var ipv6 = new UCAddressInformation();
            // An unbracketed IPv6 address given to the constructor survives ToString and parsing,
            // and it comes back without brackets.
            Assert.True(ipv6.UCAddressInformationFromString(
                new UCAddressInformation("2001:db8::5", "example.com", "ucsrv", 7225, AddressFamily.InterNetworkV6).ToString()));
            Assert.Equal("ucsrv", ipv6.sHostName);
            Assert.Equal(7225, ipv6.iPort);
            Assert.Equal("2001:db8::5", ipv6.sIPAddress);

            var unresolved = new UCAddressInformation();
            // With AddressFamily.Unknown the address still reads back as given, and the family
            // survives the round trip.
            Assert.True(unresolved.UCAddressInformationFromString(
                new UCAddressInformation("::1", "", "ucsrv", 7222, AddressFamily.Unknown).ToString()));
            Assert.Equal("::1", unresolved.sIPAddress);
            Assert.Equal(AddressFamily.Unknown, unresolved.eAddressFamily);
        }

        [Fact]
        public void SipAddressChecks()
        {
            // A string counts as SIP with or without the sip: scheme, but it needs an @ and no
            // space; normalising lowercases the address and adds sip:, keeps sips: (lowercased),
            // and returns an empty string for input that is not an address.
            Assert.True(SIPManager.IsSIPAddress("sip:alice@example.com"));
            Assert.True(SIPManager.IsSIPAddress("alice@example.com"));
            Assert.False(SIPManager.IsSIPAddress("alice"));
            Assert.False(SIPManager.IsSIPAddress("alice smith@example.com"));
            Assert.Equal("sip:alice@example.com", SIPManager.GetSIPAddressFromString("Alice@Example.com"));
            Assert.Equal("sips:bob@example.com", SIPManager.GetSIPAddressFromString("SIPS:Bob@example.com"));
            Assert.Equal(string.Empty, SIPManager.GetSIPAddressFromString("bob"));
        }
    }

    public class NetworkToolsTests
    {
        [Fact]
        public void AddressValidation()
        {
            Assert.Equal(E_ServerOrIpValid.validIPv4, NetworkTools.IsValidServerOrIpAddress("127.0.0.1"));
            Assert.Equal(E_ServerOrIpValid.validIPv6, NetworkTools.IsValidServerOrIpAddress("::1"));
            Assert.Equal(E_ServerOrIpValid.validServerName, NetworkTools.IsValidServerOrIpAddress("srv-01.example.com"));
            // A leading hyphen and whitespace-only input both give invalidValue rather than being
            // read as host names.
            Assert.Equal(E_ServerOrIpValid.invalidValue, NetworkTools.IsValidServerOrIpAddress("-srv"));
            Assert.Equal(E_ServerOrIpValid.invalidValue, NetworkTools.IsValidServerOrIpAddress(" "));
            IPAddress ip;
            Assert.True(NetworkTools.IsValidIpV4Address("10.1.2.3", out ip));
            // The IPv4 check rejects an IPv6 literal, and the IPv6 check accepts it.
            Assert.False(NetworkTools.IsValidIpV4Address("::1", out ip));
            Assert.True(NetworkTools.IsValidIpV6Address("::1", out ip));
        }

        [Fact]
        public void HostLookupAndPortProbe()
        {
            List<IPAddress> addresses = NetworkTools.GetHostIPAddresses("localhost");
            Assert.Contains(addresses, a => IPAddress.IsLoopback(a));

            // Port 0 lets the OS pick a free port, which is read back from LocalEndpoint, so the
            // test does not depend on a fixed port number.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            try
            {
                Assert.True(NetworkTools.IsPortInUse("127.0.0.1", port));
                // The scan returns the first candidate not in use; the listener holds port, so
                // port + 1 is expected as long as nothing else holds it.
                Assert.Equal(port + 1, NetworkTools.ScanForFreePort("127.0.0.1", new[] { port, port + 1 }));
            }
            finally
            {
                listener.Stop();
            }
            // After Stop the same port reads as free, while port 0 makes the probe throw instead
            // of returning false.
            Assert.False(NetworkTools.IsPortInUse("127.0.0.1", port));
            Assert.Throws<ArgumentOutOfRangeException>(() => NetworkTools.IsPortInUse("127.0.0.1", 0));
            Assert.False(string.IsNullOrEmpty(NetworkTools.GetLocalhostFqdn(true)));
        }

        [Fact]
        public void SrvLookup_AgainstResolverOnThisMachine()
        {
            // the DNS stand-in of stubs/UCServer, on the port App.config points the resolver at
            using (new UCServerStandIn.DnsSrvResponder("example.test", "ucsrv.example.test", 7225, 10053))
            {
                string server = null;
                int port = 0;
                // The ref values are filled only on success; for an unknown domain, or when
                // nothing answers, the call returns false and leaves them as the caller set them.
                Assert.True(NetworkTools.GetSIPSrvRecordFromLocal("example.test", ref server, ref port));
                Assert.Equal("ucsrv.example.test", server);
                Assert.Equal(7225, port);

                server = "unchanged";
                Assert.False(NetworkTools.GetSIPSrvRecordFromLocal("other.test", ref server, ref port));
                Assert.Equal("unchanged", server);
            }

            // no DNS server answers
            string none = "unchanged";
            int nonePort = 0;
            // The responder has been disposed by this point, so this lookup gets no answer.
            Assert.False(NetworkTools.GetSIPSrvRecordFromLocal("example.test", ref none, ref nonePort));
            Assert.Equal("unchanged", none);
        }
    }

    public class StringAndExtensionTests
    {
        [Fact]
        public void StringManipulation()
        {
            // Base64 round-trips a non-ASCII character, and hash output is lowercase hex without
            // separators.
            Assert.Equal("w6RiYw==", "äbc".EncodeToBase64());
            Assert.Equal("äbc", "w6RiYw==".DecodeFromBase64());
            Assert.Equal("900150983cd24fb0d6963f7d28e17f72", "abc".ToMD5Hash());
            Assert.Equal("a9993e364706816aba3e25717850c26c9cd0d89d", "abc".ToSHA1Hash());
            Assert.Equal("ABC", "  abc ".ToUpperTrimmedString());
            // Called on null with true, it returns null rather than throwing.
            Assert.Null(((object)null).ToLowerTrimmedString(true));
            // ROT13 shifts letters by 13 in either case and leaves the space alone, so a becomes n
            // and A becomes N.
            Assert.Equal("nopqrs NOPQRS", "abcdef ABCDEF".TransformROT13());
            Assert.Equal("cba", "abc".Reverse());
            Assert.True("a@b.de".IsEMailAddress());
            Assert.False("a@b@c".IsEMailAddress());
            // Spaces, parentheses, slash, hyphen, a leading plus and ^ are allowed between digits;
            // a plus after a digit, or any letter, makes the number not dialable.
            Assert.True("+49 (0)89 / 123-456".IsDialablePhonenumber());
            Assert.True("123^45".IsDialablePhonenumber());
            Assert.False("1+2".IsDialablePhonenumber());
            Assert.False("12a".IsDialablePhonenumber());
        }

        /// <summary>
        /// An event can only be compared to null inside its declaring type, so this property lets
        /// the test see whether RemoveAllEventHandlers left any handler.
        /// </summary>
        public class Source
        {
            public event EventHandler Changed;
            public bool HasHandlers { get { return Changed != null; } }
        }

        [Fact]
        public void ExtensionMethods()
        {
            var doc = new XDocument(new XElement("root", new XElement("a", "ü")));
            // The XML survives a UTF-8 byte round trip with its non-ASCII text intact.
            byte[] bytes = doc.ToByteArray(Encoding.UTF8);
            Assert.Equal("ü", bytes.ToXDocument().Root.Element("a").Value);
            Assert.Equal(new byte[] { 1, 2, 3 }, new MemoryStream(new byte[] { 1, 2, 3 }).ToByteArray());

            // Nonzero and zero longs map to true and false, and the string "true" parses to true.
            Assert.True(1L.ToBoolean());
            Assert.False(0L.ToBoolean());
            Assert.True("true".ToBoolean());
            // The ISO 8601 output carries no fraction or offset, while DateTime.MinValue with true
            // gives null.
            Assert.Equal("2026-03-04T05:06:07", new DateTime(2026, 3, 4, 5, 6, 7).ToISO8601DateTimeString());
            Assert.Null(DateTime.MinValue.ToISO8601DateTimeString(true));
            Assert.True(new DateTime(2026, 1, 1).IsValidTimePeriod(new DateTime(2026, 1, 2)));

            var source = new Source();
            source.Changed += (s, e) => { };
            source.RemoveAllEventHandlers();
            Assert.False(source.HasHandlers);
        }
    }

    /// <summary>
    /// Writes real registry keys, so these tests need rights on the hives they use, and they delete
    /// their keys in finally.
    /// </summary>
    public class RegistryTests
    {
        /// <summary>
        /// ERegKeyName maps each property to a registry value; UseTLS passes a second argument,
        /// "Security", and is saved and reloaded like the others.
        /// </summary>
        public class Settings
        {
            [ERegKeyName("Port")]
            public int Port { get; set; } = 7222;
            [ERegKeyName("Host")]
            public string Host { get; set; } = "localhost";
            [ERegKeyName("UseTLS", "Security")]
            public bool UseTLS { get; set; }
        }

        [Fact]
        public void RegistryManager_SavesAndLoadsConfig()
        {
            // A unique element name keeps runs from reading values that another run saved.
            string element = "Tests" + Guid.NewGuid().ToString("N");
            try
            {
                var manager = new ERegistryManager<Settings>(element);
                // bHasChanged is false right after loading, becomes true once a property of the
                // object from GetConfig is set, and is cleared by a successful Save.
                Assert.False(manager.bHasChanged);
                manager.GetConfig().Port = 7300;
                manager.GetConfig().Host = "ucsrv";
                manager.GetConfig().UseTLS = true;
                Assert.True(manager.bHasChanged);
                Assert.True(manager.Save());
                Assert.False(manager.bHasChanged);

                // A second manager on the same element reads back what Save wrote.
                var reloaded = new ERegistryManager<Settings>(element).GetConfig();
                Assert.Equal(7300, reloaded.Port);
                Assert.Equal("ucsrv", reloaded.Host);
                Assert.True(reloaded.UseTLS);
            }
            finally
            {
                // Under 64-bit Windows, HKLM\SOFTWARE writes from a 32-bit process land under
                // Wow6432Node, so both paths are removed.
                Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Wow6432Node\JALLAVIK\" + element, false);
                Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\JALLAVIK\" + element, false);
            }
        }

        [Fact]
        public void RegistryHelper_SavesIntoExistingKeyOnly()
        {
            string key = @"SOFTWARE\JallavikTests" + Guid.NewGuid().ToString("N");
            ERegistryHelper helper = ERegistryHelper.GetInstance();
            int value = 0;
            // Saving into a missing key fails instead of creating it; the test creates the key
            // itself before the successful save.
            Assert.False(helper.SaveRegistryValue(key, "Count", 5, RegistryHive.CurrentUser));
            Registry.CurrentUser.CreateSubKey(key).Close();
            try
            {
                Assert.True(helper.SaveRegistryValue(key, "Count", 5, RegistryHive.CurrentUser));
                // The ref int starts at 0, so reading back 5 proves the value was read from the
                // key.
                Assert.True(helper.TryGetRegistryValue(key, "Count", ref value, RegistryHive.CurrentUser));
                Assert.Equal(5, value);
            }
            finally
            {
                Registry.CurrentUser.DeleteSubKeyTree(key, false);
            }
        }
    }

    public class LockTests
    {
        [Fact]
        public void LockObjectAutoDispose_FiresWhenHeldTooLong()
        {
            var fired = new ManualResetEventSlim();
            // While the lock is still held, the timer started by GetLock(1) elapses, which raises
            // LockTimerElapsed and turns IsTimerElapsed true.
            using (var lockObject = new LockObjectAutoDispose(0, "job-42"))
            {
                lockObject.LockTimerElapsed += (s, e) => fired.Set();
                IDisposable held = lockObject.GetLock(1);
                Assert.False(lockObject.IsTimerElapsed());
                Assert.True(fired.Wait(5000));
                Assert.True(lockObject.IsTimerElapsed());
                Assert.Equal("job-42", lockObject.GetLockIdentifierString());

                // another thread waits until the lock is released
                var taken = new ManualResetEventSlim();
                // The timer elapsing does not release the lock, so this thread stays blocked, and
                // taken stays unset, until held.Dispose().
                var other = new Thread(() => { using (lockObject.GetLock(60)) taken.Set(); });
                other.Start();
                Assert.False(taken.Wait(200));
                held.Dispose();
                Assert.True(taken.Wait(5000));
                other.Join();
            }
        }

        [Fact]
        public void LockObjectAutoDispose_ReleasedInTimeDoesNotFire()
        {
            var fired = new ManualResetEventSlim();
            using (var lockObject = new LockObjectAutoDispose())
            {
                lockObject.LockTimerElapsed += (s, e) => fired.Set();
                // Releasing before the timer runs out means no event is raised and IsTimerElapsed
                // stays false.
                lockObject.GetLock(1).Dispose();
                Assert.False(fired.Wait(2000));
                Assert.False(lockObject.IsTimerElapsed());
            }
        }

        [Fact]
        public void EUcThreadLock_RegistersHoldersAndWritesDumps()
        {
            // The EUcThreadLock settings are static, so they are set here and reset in finally,
            // and any other code in the process sees them in the meantime.
            string dir = Path.Combine(Path.GetTempPath(), "euclock" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var target = new object();
            try
            {
                EUcThreadLock.sThreadActivityScanningFilepath = dir;
                EUcThreadLock.bThreadActivityScanningIsEnabled = true;

                // The returned object holds the lock on target and records a lock id along with
                // the target's hash code.
                EUcThreadLock first = EUcThreadLock.Lock(target);
                Assert.True(first.bIsActive);
                Assert.True(first.lockId > 0);
                Assert.Equal(target.GetHashCode(), first.objHash);

                EUcThreadLock second = null;
                var other = new Thread(() => { second = EUcThreadLock.Lock(target); second.Dispose(); });
                other.Start();
                // The second thread blocks inside Lock until first is disposed, and the lock ids
                // rise by one for each lock taken.
                Assert.False(other.Join(200));               // waits for the holder
                first.Dispose();
                Assert.True(other.Join(5000));
                Assert.Equal(first.lockId + 1, second.lockId);
                // The blocked time shows up as a gap of at least 150 between nStart and nAcquired,
                // which is checked against the 200 ms Join wait above.
                Assert.True(second.nAcquired - second.nStart >= 150);

                string dump = "";
                // The dump can appear after Dispose, so the loop polls for up to five seconds
                // until the file named after first's lock id holds the closing tag.
                for (int i = 0; i < 50 && !dump.Contains("</EUcThreadLock>"); i++)
                {
                    Thread.Sleep(100);
                    string file = Path.Combine(dir, "Thread" + first.lockId + ".log");
                    if (File.Exists(file))
                        dump = File.ReadAllText(file);
                }
                Assert.Contains("<objHash>" + target.GetHashCode() + "</objHash>", dump);
            }
            finally
            {
                EUcThreadLock.bThreadActivityScanningIsEnabled = false;
                EUcThreadLock.sThreadActivityScanningFilepath = null;
                Directory.Delete(dir, true);
            }
        }
    }

    public class LoggingTests
    {
        [Fact]
        public void NLogConfigManager_FileTargetWritesLog()
        {
            // The directory is not created here; it must exist after logging, which shows the file
            // target creates it.
            string dir = Path.Combine(Path.GetTempPath(), "nlogcfg" + Guid.NewGuid().ToString("N"));
            var manager = new NLogConfigManager();
            manager.NLogFilepath = dir;
            // A negative history count is replaced by 90, and setting these properties marks the
            // manager as changed.
            manager.NLogKeepHistory = -1;
            manager.NLogLevel = NLog.LogLevel.Info;
            Assert.True(manager.bHasChanged);
            Assert.Equal(90, manager.NLogKeepHistory);
            Assert.Equal(NLog.LogLevel.Warn, manager.GetNLogLevelFromString("Warn"));

            // GetLogfileTarget is non-public, so it is reached through reflection, and the rule
            // routes levels from the manager's level up to Fatal to it.
            var target = (NLog.Targets.FileTarget)typeof(NLogConfigManager)
                .GetMethod("GetLogfileTarget", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(manager, null);
            var config = new NLog.Config.LoggingConfiguration();
            config.AddRule(manager.NLogLevel, NLog.LogLevel.Fatal, target);
            NLog.LogManager.Configuration = config;
            try
            {
                NLog.LogManager.GetLogger("ENetCLRLib.Test").Info("written through the file target");
                // Debug is below the rule's minimum level of Info, so this message must not be
                // written.
                NLog.LogManager.GetLogger("ENetCLRLib.Test").Debug("below the level");
                NLog.LogManager.Flush();

                // Exactly one file is written, and its name starts with log_ followed by today's
                // date in yyyy-MM-dd.
                string file = Directory.GetFiles(dir).Single();
                Assert.StartsWith("log_" + DateTime.Now.ToString("yyyy-MM-dd"), Path.GetFileName(file));
                string text = File.ReadAllText(file);
                Assert.Contains("Info", text);
                Assert.Contains("written through the file target", text);
                Assert.DoesNotContain("below the level", text);
            }
            finally
            {
                // Clearing the global configuration detaches the file target before its directory
                // is deleted, so later tests start without it.
                NLog.LogManager.Configuration = null;
                if (Directory.Exists(dir))
                    Directory.Delete(dir, true);
            }
        }
    }
}
