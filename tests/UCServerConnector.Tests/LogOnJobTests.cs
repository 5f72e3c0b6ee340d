/*
 * Covers log-on, keep-alive, log-off and refusal. The outcomes are checked on the User object and
 * on the server's list of sessions per account. Anonymous log-on is checked with empty and with
 * null credentials.
 */
using System;
using System.Linq;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>Log-on, keep-alive and log-off; refusal, anonymous log-on, session reuse.</summary>
    public class LogOnJobTests : JobTestBase
    {
        [Fact]
        public void LogOnKeepsAliveAndLogsOffWhenIdle()
        {
            UCUser account = NewUser("alice");
            User alice = LogOn(account);
            Assert.Equal(account.ContactId, alice.GetMyContact().sContactId);
            // The version reported after log-on is the one the test server sends, and the
            // session's transport is TLS.
            Assert.Equal("1.0", alice.UCServerVersion);
            Assert.True(Server.Sessions(account).Single().Transport.Tls);

            // The same server, user and device share one session.
            var again = new User(alice.DeviceIdentifier, alice.DeviceName, E_CLIENTAPPID.MOBILE_SDK, "");
            Assert.True(again.Login(account.Name, account.Password, "127.0.0.1", Server.Port));
            Assert.Single(Server.Sessions(account));

            // A user logged off is dropped by the idle pass (every 31 s); one that stays keeps its
            // session alive (every 30 s).
            UCUser stays = NewUser("amy");
            LogOn(stays);
            Assert.True(alice.Logoff());
            Assert.True(again.Logoff());
            // The wait of up to 75000 ms outlasts both intervals named above, so the idle pass and
            // at least one keep-alive have had time to run.
            Assert.True(Eventually(() => Server.Sessions(account).Count == 0 && Server.Sessions(stays).Single().KeepAlives > 0, 75000));
        }

        [Fact]
        public void WrongPasswordIsRefused()
        {
            UCUser account = NewUser("carol");
            var user = new User(Guid.NewGuid(), "dev", E_CLIENTAPPID.MOBILE_SDK, "");
            // A wrong password returns false, sets LastError and opens no session.
            Assert.False(user.Login(account.Name, "wrong", "127.0.0.1", Server.Port));
            Assert.NotNull(user.LastError);
            Assert.Empty(Server.Sessions(account));

            // A client that insists on a trusted certificate refuses the stand-in's self-signed one.
            user.ClearLastError();
            Assert.False(user.Login(account.Name, account.Password, "127.0.0.1", Server.Port, E_TLSSecurityOption.TLS_Trusted));
            Assert.Empty(Server.Sessions(account));
        }

        [Fact]
        public void RefusedUserIsDisposedAtTheEndOfItsUsingBlock()
        {
            UCUser account = NewUser("erin");
            // The using block disposes a user whose log-on was refused; the test passes only if
            // that disposal does not throw.
            using (var user = new User(Guid.NewGuid(), "dev", E_CLIENTAPPID.MOBILE_SDK, ""))
                Assert.False(user.Login(account.Name, "wrong", "127.0.0.1", Server.Port));
        }

        [Fact]
        public void LogOnAfterARefusalNeedsNoClearing()
        {
            UCUser account = NewUser("dave");
            var user = new User(Guid.NewGuid(), "dev", E_CLIENTAPPID.MOBILE_SDK, "");
            Assert.False(user.Login(account.Name, "wrong", "127.0.0.1", Server.Port));
            // A correct log-on right after a refusal succeeds without ClearLastError.
            Assert.True(user.Login(account.Name, account.Password, "127.0.0.1", Server.Port), user.LastError?.sError);
            Assert.Equal(account.ContactId, user.GetMyContact().sContactId);
        }

        [Fact]
        public void AnonymousLogOnGetsAUserFromTheServer()
        {
            var guest = new User(Guid.NewGuid(), "kiosk", E_CLIENTAPPID.MOBILE_SDK, "");
            // With anonymous authentication and an empty user name, the server creates a user
            // whose name starts with "anonymous-", marks it Anonymous and gives it one session.
            Assert.True(guest.Login("", "", "web-visitor", "127.0.0.1", Server.Port, E_AUTHENTIFICATION_TYPE.ANONYMOUS), guest.LastError == null ? "" : guest.LastError.sError);
            Assert.True(guest.IsAnonymousUser);
            Assert.StartsWith("anonymous-", guest.LoginUserName);
            Assert.True(Server.Users[guest.LoginUserName].Anonymous);
            Assert.Single(Server.Sessions(Server.Users[guest.LoginUserName]));
        }

        [Fact]
        public void AnonymousLogOnWithoutAUserNameGetsAUserFromTheServer()
        {
            var guest = new User(Guid.NewGuid(), "kiosk", E_CLIENTAPPID.MOBILE_SDK, "");
            // Null user name and password are accepted just like empty ones.
            Assert.True(guest.Login(null, null, "web-visitor", "127.0.0.1", Server.Port, E_AUTHENTIFICATION_TYPE.ANONYMOUS), guest.LastError == null ? "" : guest.LastError.sError);
            Assert.StartsWith("anonymous-", guest.LoginUserName);
        }
    }
}
