/*
 * Tests two ways of finding the server for a log-on. In the first, a host cache file names the
 * server; in the second, a DNS SRV answer for the presence domain names it. The host cache test
 * loads a file, logs on by the cached name, then saves the storage back and reads the entry again.
 * The SRV test runs its lookup in a separate AppDomain and passes values in and out with SetData
 * and GetData.
 */
using System;
using System.IO;
using UCServerConnector.Model;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>Locating the server through the host cache file and the DNS SRV record.</summary>
    public class LocatorJobTests : JobTestBase
    {
        [Fact]
        public void HostCacheFileNamesTheServer()
        {
            UCUser wes = NewUser("wes");
            string folder = Path.Combine(Path.GetTempPath(), "srvlocator-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // "ucserver" resolves nowhere: only the cache file knows its address and port.
                File.WriteAllText(Path.Combine(folder, "SrvLocator.conf"), "uc.test:ucserver:" + Server.Port + ":127.0.0.1:2" + Environment.NewLine);
                SrvLocatorStorage.Instance.LoadUCAddressInformation(folder);
                var user = new User(Guid.NewGuid(), "wes-device", E_CLIENTAPPID.MOBILE_SDK, "");
                // Port 1 is passed, yet exactly one session appears, so the port and address must
                // come from the loaded cache entry.
                Assert.True(user.Login(wes.Name, wes.Password, "ucserver", 1), user.LastError?.sError);
                Assert.Single(Server.Sessions(wes));

                // The file is deleted before saving, so any entry found afterwards can only come
                // from the storage held in memory.
                File.Delete(Path.Combine(folder, "SrvLocator.conf"));
                SrvLocatorStorage.Instance.SaveUCAddressInformation(folder);
                Assert.Contains(":ucserver:" + Server.Port + ":127.0.0.1:", File.ReadAllText(Path.Combine(folder, "SrvLocator.conf")));
            }
            finally
            {
                // The temporary folder is removed recursively even when an assertion fails.
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void SrvRecordOfThePresenceDomainNamesTheServer()
        {
            UCUser xia = NewUser("xia");
            // The responder answers SRV queries for the server's domain with a host name and the
            // server's port; disposing it at the end of the block stops it.
            using (var dns = new DnsSrvResponder(Server.Domain, "localhost", Server.Port))
            {
                // The resolver reads its "DnsServers" setting once: the lookup runs in a domain whose configuration points it at the responder.
                string config = Path.Combine(Path.GetTempPath(), "dns-" + Guid.NewGuid().ToString("N") + ".config");
                File.WriteAllText(config, "<?xml version=\"1.0\"?><configuration><appSettings><add key=\"DnsServers\" value=\"127.0.0.1:" + dns.Port + "\"/></appSettings></configuration>");
                // The new domain reads its settings from the written configuration file, so the
                // resolver there sees the responder's port.
                AppDomain domain = AppDomain.CreateDomain("dns", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config });
                try
                {
                    domain.SetData("domain", Server.Domain);
                    // Resolve is static because it runs inside the other domain, which shares no
                    // objects with this one; values pass only through SetData and GetData.
                    domain.DoCallBack(Resolve);
                    Assert.Equal("localhost", domain.GetData("name"));
                    Assert.Equal(Server.Port, domain.GetData("port"));
                }
                finally
                {
                    AppDomain.Unload(domain);
                    File.Delete(config);
                }
                var user = new User(Guid.NewGuid(), "xia-device", E_CLIENTAPPID.MOBILE_SDK, "");
                // A log-on with the resolved host name and port must then succeed.
                Assert.True(user.Login(xia.Name, xia.Password, "localhost", Server.Port), user.LastError?.sError);
            }
        }

        private static void Resolve()
        {
            // The item is built with an empty first argument and the domain passed in, then
            // resolved through DNS.
            var item = new UCServerItem("", (string)AppDomain.CurrentDomain.GetData("domain"));
            item.ResolveDns();
            AppDomain.CurrentDomain.SetData("name", item.ServerName);
            AppDomain.CurrentDomain.SetData("port", item.ServerPort);
        }
    }
}
