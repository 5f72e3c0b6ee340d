using System;
using System.Diagnostics;
using System.Threading;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>
    /// These tests run against one UC server stand-in on 127.0.0.1 at a port the system picks
    /// (the connector keeps one address per host name, as its host cache does), each test with
    /// users of its own, logged on through User.Login as the example does.
    /// </summary>
    public abstract class JobTestBase
    {
        protected static readonly UCServer Server = new UCServer();
        private static int s_Users;

        /// <summary>A new user of the stand-in with a line of its own: name, password and line.</summary>
        protected static UCUser NewUser(string name)
        {
            int n = Interlocked.Increment(ref s_Users);
            return Server.AddUser(name + n, "pw-" + name + n, name + " Tester" + n, (300 + n).ToString());
        }

        /// <summary>The user logged on to the stand-in (over TLS, the stand-in's certificate taken unvalidated).</summary>
        protected static User LogOn(UCUser account)
        {
            var user = new User(Guid.NewGuid(), account.Name + "-device", E_CLIENTAPPID.MOBILE_SDK, "");
            Assert.True(user.Login(account.Name, account.Password, "127.0.0.1", Server.Port), user.LastError == null ? "" : user.LastError.sError);
            user.GetEvents();
            return user;
        }

        /// <summary>Waits, bounded, until the condition holds.</summary>
        protected static bool Eventually(Func<bool> condition, int milliseconds = 5000)
        {
            var watch = Stopwatch.StartNew();
            while (!condition())
            {
                if (watch.ElapsedMilliseconds > milliseconds)
                    return false;
                Thread.Sleep(20);
            }
            return true;
        }
    }
}
