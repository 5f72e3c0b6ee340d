/*
 * Represents a user group profile and converts it between the connector model and AsnGroupProfile.
 * The internal constructor decodes a received profile, GetAsnObject encodes it for sending, and
 * Clone produces a separate copy. The parameterless constructor creates a new profile with a fresh
 * GUID and an empty member list, but leaves both rights objects null. Static group rights are a
 * long exposed as E_GLOBAL_USERRIGHTS through a casting property, and membership is a list of DN
 * paths.
 */
namespace UCServerConnector.Model
{
    using System;
    using System.Collections.Generic;
    using ENetASNLibV4;
    using ENetCLRLib;
    using NLog;

    public class GroupProfile
    {
        public bool bEnabled = true;
        public string sGroupName = "";
        public string sObjectGuid = "";
        public string sDNPath = "";
        public string sPhoneNumber = "";
        public string sPhoneSecondary = "";
        /// <summary>
        /// Null for a new profile, and GetAsnObject then leaves the ASN.1 field unset. A decoded
        /// profile always gets an instance.
        /// </summary>
        private OptionalParameters optionalParams = null;

        public long lGroupStaticRights;
        /// <summary>
        /// Plain cast both ways with no range check, so a stored 5 reads back as the enum value 5
        /// whether or not a member is named for it.
        /// </summary>
        public E_GLOBAL_USERRIGHTS eGroupStaticRights
        {
            get
            {
                return (E_GLOBAL_USERRIGHTS)lGroupStaticRights;
            }
            set
            {
                this.lGroupStaticRights = (long)value;
            }
        }

        public List<string> memberDNPathList = null;

        public string sGroupLeaderDN;
        public string sGroupCoLeaderDN;

        public UserDynamicRights groupRightDetails = null;
        public UserDynamicRights groupLeaderRightDetails;

        public string sObjectSid;
        public long lGroupProfileVersion;

        /// <summary>
        /// Guid.NewGuid gives each new profile a distinct identifier, formatted by ToString as 32
        /// hex digits in hyphenated groups of 8-4-4-4-12.
        /// </summary>
        public GroupProfile()
        {
            sObjectGuid = Guid.NewGuid().ToString();
            this.memberDNPathList = new List<string>();
        }

        internal GroupProfile(AsnGroupProfile asnGroupProfile)
        {
            // Only 1 counts as enabled. GetAsnObject writes back 1 or 0, so a received 2 is sent
            // again as 0.
            this.bEnabled = asnGroupProfile.iEnabled.mValue == 1;
            this.sGroupName = ENetCLRLib.Common.Asn1ToString( asnGroupProfile.u8sGroupName );
            this.sObjectGuid = ENetCLRLib.Common.Asn1ToString( asnGroupProfile.u8sobjectGUID );
            this.sPhoneNumber = ENetCLRLib.Common.Asn1ToString( asnGroupProfile.u8sPhoneNumber );
            this.sPhoneSecondary = ENetCLRLib.Common.Asn1ToString( asnGroupProfile.u8sPhoneSecondary );
            this.sDNPath = ENetCLRLib.Common.Asn1ToString(asnGroupProfile.u8sDNPath);
            this.sGroupLeaderDN = ENetCLRLib.Common.Asn1ToString(asnGroupProfile.u8sGroupLeaderDN);
            this.sGroupCoLeaderDN = ENetCLRLib.Common.Asn1ToString(asnGroupProfile.u8sGroupCoLeaderDN);
            this.lGroupStaticRights = asnGroupProfile.iGroupStaticRights.mValue;
            this.groupRightDetails = new UserDynamicRights(asnGroupProfile.asnGroupRightDetails);
            this.groupLeaderRightDetails = new UserDynamicRights(asnGroupProfile.asnGroupLeaderRightDetails);
            this.sObjectSid = ENetCLRLib.Common.Asn1ToString(asnGroupProfile.u8sObjectSid);
            this.lGroupProfileVersion = asnGroupProfile.iGroupProfileVersion.mValue;
            this.optionalParams = new OptionalParameters(asnGroupProfile.optionalParams);
            this.memberDNPathList = new List<string>();
            // Each DN is converted in received order, and without listUserDNs the list stays
            // empty. When listUserDNs is present, its elements array is read without a null check.
            if (asnGroupProfile.listUserDNs != null)
            {
                foreach (Com.Garlabex.Asn1.Runtime.Asn1UTF8String asnUserDN in asnGroupProfile.listUserDNs.elements)
                {
                    this.memberDNPathList.Add(ENetCLRLib.Common.Asn1ToString( asnUserDN ));
                }
            }
        }

        /// <summary>
        /// groupRightDetails and groupLeaderRightDetails must both be set before this call, because
        /// their GetAsnObject is invoked without a null check. A profile from the parameterless
        /// constructor has neither set. memberDNPathList must also be non-null.
        /// </summary>
        internal AsnGroupProfile GetAsnObject()
        {
            var asnGroupProfile = new ENetASNLibV4.AsnGroupProfile();

            asnGroupProfile.iEnabled = this.bEnabled ? new Com.Garlabex.Asn1.Runtime.Asn1Integer(1) : new Com.Garlabex.Asn1.Runtime.Asn1Integer(0);

            asnGroupProfile.u8sGroupName = ENetCLRLib.Common.EnsureAsn1String(sGroupName);
            asnGroupProfile.u8sDNPath = ENetCLRLib.Common.EnsureAsn1String(sDNPath);
            asnGroupProfile.u8sPhoneNumber = ENetCLRLib.Common.EnsureAsn1String(sPhoneNumber);
            asnGroupProfile.u8sPhoneSecondary = ENetCLRLib.Common.EnsureAsn1String(sPhoneSecondary);
            asnGroupProfile.u8sobjectGUID = ENetCLRLib.Common.EnsureAsn1String(sObjectGuid);
            asnGroupProfile.iGroupStaticRights = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lGroupStaticRights);
            asnGroupProfile.u8sGroupLeaderDN = ENetCLRLib.Common.EnsureAsn1String(this.sGroupLeaderDN);
            asnGroupProfile.u8sGroupCoLeaderDN = ENetCLRLib.Common.EnsureAsn1String(this.sGroupCoLeaderDN);
            asnGroupProfile.asnGroupRightDetails = this.groupRightDetails.GetAsnObject();
            asnGroupProfile.asnGroupLeaderRightDetails = this.groupLeaderRightDetails.GetAsnObject();
            asnGroupProfile.u8sObjectSid = ENetCLRLib.Common.EnsureAsn1String(this.sObjectSid);
            asnGroupProfile.iGroupProfileVersion = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lGroupProfileVersion);

            // UserDN list
            asnGroupProfile.listUserDNs = new ENetASNLibV4.UTF8StringList();
            // The member list is always sent, as a zero-length array when there are no members;
            // two DNs fill indexes 0 and 1.
            asnGroupProfile.listUserDNs.elements =
                new Com.Garlabex.Asn1.Runtime.Asn1UTF8String[this.memberDNPathList.Count];
            for (var i = 0; i < this.memberDNPathList.Count; i++)
            {
                var userDN = this.memberDNPathList[i];
                asnGroupProfile.listUserDNs.elements[i] = ENetCLRLib.Common.EnsureAsn1String(userDN);
            }

            if (this.optionalParams != null)
            {
                asnGroupProfile.optionalParams = this.optionalParams.GetAsnObject();
            }

            return asnGroupProfile;
        }

        /// <summary>
        /// optionalParams, memberDNPathList and both UserDynamicRights objects are copied, so the
        /// copy shares nothing mutable with the original.
        /// </summary>
        public object Clone()
        {
            // MemberwiseClone copies the strings, the flag, the rights value and the version
            // directly. The following lines then replace each reference field that could be
            // changed in place.
            var groupProfile = (GroupProfile)this.MemberwiseClone();
            if (this.optionalParams != null)
            {
                groupProfile.optionalParams = (OptionalParameters)this.optionalParams.Clone();
            }
            groupProfile.memberDNPathList = this.memberDNPathList != null ? new List<string>(this.memberDNPathList) : null;
            groupProfile.groupRightDetails = this.groupRightDetails != null ? (UserDynamicRights)this.groupRightDetails.Clone() : null;
            groupProfile.groupLeaderRightDetails = this.groupLeaderRightDetails != null ? (UserDynamicRights)this.groupLeaderRightDetails.Clone() : null;

            return groupProfile;
        }
    }
}
