using System.Collections.Generic;
using System.IO;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;


namespace UCServerConnector.Model
{
    ///<summary>Describes configuration data of the UCServer</summary>
    public class UserManagerSettings
    {
        ///<summary>Value of the <see cref="E_USERMANAGER_INTERFACETYPE"/> enumeration.</summary>
        public E_USERMANAGER_INTERFACETYPE eSelectedUMMode;

        ///<summary>Value of the <see cref="E_USERMANAGER_AUTHENTICATION"/> enumeration.</summary>
        public E_USERMANAGER_AUTHENTICATION eUMSecurity;

        ///<summary>Value of the <see cref="E_USERMANAGER_SELFINSTALL"/> enumeration.</summary>
        public E_USERMANAGER_SELFINSTALL eUMSelfInstall;

        ///<summary>Set to <c>true</c> if the first SIP account on all devices should be registered and bound to the client automatically.</summary>
        public bool bAutoBindFirstLine;

        ///<summary>Set to <c>true</c> if the second SIP account on all devices should be registered and bound to the client automatically.</summary>
        public bool bAutoBindSecondLine;

        ///<summary>Value of the <see cref="E_PHONENUMBERFORMATS"/> enumeration.</summary>
        public E_PHONENUMBERFORMATS ePhoneNumberPreformatFormat;

        ///<summary>Set to <c>true</c> if the LDAP base attribute write back is supported by UCServer.</summary>
        public bool bLDAPBaseAttributeWriteBackEnabled;

        ///<summary>List of the presence domains served by the UCServer.</summary>
        public List<string> listPresenceDomain;

        ///<summary>The Domain used for ActiveDirectory Authentication</summary>
        public string sActiveDirectoryDomain;

        ///<summary>The distinguished name of the OU= in the Active Directory in which to the user are searched. If you specfify it, it must contain the Active Directory Domain.</summary>
        public string sActiveDirectoryBaseDNUsers;

        ///<summary>The Hostname of the Active Directory Server</summary>
        public string sActiveDirectoryHostName;

        ///<summary>The Port of the Active Directory Server</summary>
        public int iActiveDirectoryHostPort;

        ///<summary>Set to <c>true</c> indicates that the selected UM Mode of the UC Server is an ActiveDirectory or an LDAP Server.</summary>
       public bool bUserManagerByActiveDirectoryOrLDAP;

        internal OptionalParameters optionalParams = new OptionalParameters();
        internal UserManagerSettings(AsnGetUserManagerSettingsResult asnUserManagerSettingsResult)
        {
            // The enum casts are unchecked. A value the server sends that is unknown here is
            // stored as is and never rejected.
            eSelectedUMMode = (E_USERMANAGER_INTERFACETYPE) asnUserManagerSettingsResult.iSelectedUMMode.mValue;
            eUMSecurity = (E_USERMANAGER_AUTHENTICATION) asnUserManagerSettingsResult.iUMSecurity.mValue;
            eUMSelfInstall = (E_USERMANAGER_SELFINSTALL) asnUserManagerSettingsResult.iUMSelfInstall.mValue;
            ePhoneNumberPreformatFormat = (E_PHONENUMBERFORMATS) asnUserManagerSettingsResult.iPhoneNumberPreformatFormat.mValue;
            listPresenceDomain = new List<string>();
            // A missing list, or a list without elements, gives an empty listPresenceDomain rather
            // than null.
            if ((asnUserManagerSettingsResult.u8slistPresenceDomain != null)
                && (asnUserManagerSettingsResult.u8slistPresenceDomain.elements != null))
            {
                foreach (Asn1UTF8String utF8String in asnUserManagerSettingsResult.u8slistPresenceDomain.elements)
                {
                    listPresenceDomain.Add(Common.Asn1ToString(utF8String));
                }
            }
            bAutoBindFirstLine = asnUserManagerSettingsResult.bAutoBindFirstLine.mValue;
            bAutoBindSecondLine = asnUserManagerSettingsResult.bAutoBindSecondLine.mValue;
            bLDAPBaseAttributeWriteBackEnabled = asnUserManagerSettingsResult.bLDAPBaseAttributeWriteBackEnabled.mValue;

            // The optional parameters must be read before the switch, because the directory
            // settings are taken from them.
            optionalParams = new OptionalParameters(asnUserManagerSettingsResult.optionalParams);

            // Resets to the "not configured" state: null strings and port -1. Only the AD and LDAP
            // branch may overwrite these.
            sActiveDirectoryDomain = null;
            sActiveDirectoryBaseDNUsers = null;
            sActiveDirectoryHostName = null;
            iActiveDirectoryHostPort = -1;
            switch (eSelectedUMMode)
            {
                case E_USERMANAGER_INTERFACETYPE.ACTIVEDIRECTORY: 
                case E_USERMANAGER_INTERFACETYPE.LDAP:
                    {
                        OptionalParamValue optionalParamValue;

                        bUserManagerByActiveDirectoryOrLDAP = true;

                        // A missing optional value leaves the field null. Each value is read as
                        // the string form of its element.
                        optionalParamValue = optionalParams.GetParamValue("ActiveDirectoryDomain");
                        sActiveDirectoryDomain = ((optionalParamValue != null) ? optionalParamValue.GetElement().ToString() : null);

                        optionalParamValue = optionalParams.GetParamValue("ActiveDirectoryBaseDNUsers");
                        sActiveDirectoryBaseDNUsers = ((optionalParamValue != null) ? optionalParamValue.GetElement().ToString() : null);

                        optionalParamValue = optionalParams.GetParamValue("ActiveDirectoryHostName");
                        sActiveDirectoryHostName = ((optionalParamValue != null) ? optionalParamValue.GetElement().ToString() : null);
                        
                        optionalParamValue = optionalParams.GetParamValue("ActiveDirectoryHostPort");
                        
                        // A missing port leaves -1 from the reset above. A port that is present
                        // but not numeric also ends as -1, because TryParse writes 0 on failure
                        // and that 0 is replaced here.
                        if ((optionalParamValue != null) && (!int.TryParse(optionalParamValue.GetElement().ToString(), out iActiveDirectoryHostPort)))
                        {
                            iActiveDirectoryHostPort = -1;
                        }
                        break;
                    }
                default:
                    {
                        // Every other mode clears the directory settings, so the flag and the
                        // fields stay consistent.
                        bUserManagerByActiveDirectoryOrLDAP = false;
                        sActiveDirectoryDomain = null;
                        sActiveDirectoryBaseDNUsers = null;
                        sActiveDirectoryHostName = null;
                        iActiveDirectoryHostPort = -1;
                        break;
                    }
            }
        }
    }

}
