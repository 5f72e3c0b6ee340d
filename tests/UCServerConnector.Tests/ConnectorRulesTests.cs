/*
 * Exercises connector parts that need no server. These are the per-user search cache and its
 * lifetimes, the BER round trip of optional parameters, and the Clone methods of rights, contact
 * groups and user profiles. Each test builds its objects directly and checks their state after
 * each operation.
 */
using System;
using System.Threading;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using UCServerConnector.Caching;
using UCServerConnector.Model;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>Rules of the connector's own code that its calls rest on.</summary>
    public class ConnectorRulesTests
    {
        [Fact]
        public void CachedSearchExpiresUnlessItsLifetimeIsExtended()
        {
            var cache = new CacheManager();
            Guid user = Guid.NewGuid(), search = Guid.NewGuid(), other = Guid.NewGuid();
            // Both entries start with a lifetime of 1, which the 1200 ms sleeps below outlast.
            cache.AddOrUpdateCache(user, search, new ContactStatusRequestCacheResult(new ContactStatusRequestResult()), 1);
            cache.AddOrUpdateCache(user, other, new ContactStatusRequestCacheResult(new ContactStatusRequestResult()), 1);
            Assert.NotNull(cache.GetCacheResultDatas(user, search));

            // The lifetime is raised for the user's entries, so the search entry survives the
            // first sleep.
            cache.UpdateCacheLifetime(user, 60);
            Thread.Sleep(1200);
            Assert.NotNull(cache.GetCacheResultDatas(user, search));

            // Re-adding the other entry with lifetime 1 sets it back to short, so it expires after
            // the second sleep while the search entry stays.
            cache.AddOrUpdateCache(user, other, new ContactStatusRequestCacheResult(new ContactStatusRequestResult()), 1);
            Thread.Sleep(1200);
            Assert.Null(cache.GetCacheResultDatas(user, other));
            // Only the search entry is left under the user's key after the expired one is gone.
            Assert.Single(cache.GetAllCacheResults()[user].GetCacheItems());

            cache.RemoveCacheDatas(user, search);
            Assert.Null(cache.GetCacheResultDatas(user, search));
        }

        [Fact]
        public void OptionalParameterValuesKeepTheirKindOnTheWire()
        {
            var parameters = new OptionalParameters
            {
                new OptionalParam("ClientDeviceName", "Büro"),
                new OptionalParam("AnonymousLogin", 1),
                new OptionalParam("Photo", new byte[] { 1, 2, 3 })
            };
            var buffer = new Asn1BerEncodeBuffer();
            // The parameters are encoded and decoded as the ASN.1 object they turn into.
            parameters.GetAsnObject().Encode(buffer, true);
            var decoded = new AsnOptionalParameters();
            decoded.Decode(new Asn1BerDecodeBuffer(buffer.MsgCopy));
            var received = new OptionalParameters(decoded);

            // The lookup in lower case still finds the parameter, and the string value keeps its
            // string choice after decoding.
            Assert.Equal(E_OPTIONALPARAMVALUE_TYPE.STRINGDATA, received.GetParamValue("clientdevicename").ChoiceID);
            Assert.True(received.TryGetParamValue("ClientDeviceName", out string name));
            Assert.Equal("Büro", name);
            Assert.True(received.TryGetParamValue("AnonymousLogin", out long flag));
            Assert.Equal(1, flag);
            Assert.Equal(new byte[] { 1, 2, 3 }, received.GetByteArrayParam("Photo"));
            // Asking for the string parameter as a number returns false rather than converting the
            // value.
            Assert.False(received.TryGetParamValue("ClientDeviceName", out long _));
        }

        [Fact]
        public void CopiesKeepEveryStateOfTheirSource()
        {
            var rights = new DynamicRights("sip:ann@uc.test", "sip:bob@uc.test", true);
            var rightsCopy = (DynamicRights)rights.Clone();
            // The copy keeps the owner and a right level that is still NOT_SET, and it compares
            // equal to its source.
            Assert.Equal(E_DYNAMIC_RIGHT_LEVEL.NOT_SET, rightsCopy.eDynamicRightLevel);
            Assert.Equal("sip:ann@uc.test", rightsCopy.Owner);
            Assert.True(rightsCopy.Equals(rights));

            var group = new ContactGroup { GroupClusterId = "100", GroupId = "g:G780", GroupName = "Team", Expanded = false };
            group.AddItem("sip:bob@uc.test", false);
            // An item added to the copy shows up only in the copy, so the item lists of the copy
            // and the source are separate.
            var groupCopy = (ContactGroup)group.Clone();
            groupCopy.AddItem("sip:eve@uc.test", false);
            Assert.False(groupCopy.Expanded);
            Assert.Equal(new[] { "sip:bob@uc.test", "sip:eve@uc.test" }, groupCopy.GetIncludedItems());
            Assert.Equal(new[] { "sip:bob@uc.test" }, group.GetIncludedItems());
        }

        [Fact]
        public void ProfileCopySharesNothingWithItsSource()
        {
            var profile = new UserProfile { remoteContact = new NetDatabaseContact { sDisplayName = "Ann" } };
            // Each change to the copy's monitor line list, property bag and remote contact must
            // leave the source unchanged.
            var copy = (UserProfile)profile.Clone();
            copy.userMonitorLineList.Add("201");
            copy.propertyBag.Properties.Add(new StringPair("desk", "3"));
            copy.remoteContact.sDisplayName = "Bob";
            Assert.Empty(profile.userMonitorLineList);
            Assert.Empty(profile.propertyBag.Properties);
            Assert.Equal("Ann", profile.remoteContact.sDisplayName);
        }
    }
}
