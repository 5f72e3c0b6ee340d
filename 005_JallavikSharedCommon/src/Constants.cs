/*
 * Holds shared constants and turns a data-source identifier into a readable label. The constants
 * are a default port number, a default location name and a table of four-character identifiers,
 * DB01 to DB39 plus DB99. GetEntryStoreIDFromDBID trims and upper-cases its input, then matches it
 * against those constants in a switch. Anything it does not recognise still gets a label: the
 * normalized text with "PCDB " in front. The class is static and keeps no state, so every call
 * stands on its own.
 */
using System;

namespace Jallavik.Shared.Common
{
    public static class Constants
    {
        /// <summary>
        /// Default port number, stored as a const. Its value is copied into calling assemblies at
        /// build time, so changing it also requires rebuilding those callers.
        /// </summary>
        public const int UCServerDefaultPort = 7222;
        /// <summary>
        /// Default location name. Because it is const, other code can use it as a switch label or
        /// an attribute argument.
        /// </summary>
        public const string UCServerDefaultLocationName = "Default";

        /// <summary>
        /// Each identifier is "DB" plus two digits, written in upper case. GetEntryStoreIDFromDBID
        /// upper-cases its input before matching, so a lower-case value here would never match and
        /// would fall to the default branch.
        /// </summary>
        public const string EntryIDDB_ProCallExpress22 = "DB01";   //ProCall Express 2.2
        public const string EntryIDDB_WindowsAddressbook = "DB02";   //Windows Addressbook
        public const string EntryIDDB_MapiExchange = "DB03";   //Exchange (Mapi)
        public const string EntryIDDB_MapiPersonalAddressbook = "DB04";   //Mapi Addressbook (Personal Adressbook)
        public const string EntryIDDB_LotusNotes = "DB05";   //IBM Notes Datasource
        public const string EntryIDDB_ODBC = "DB06";   //ODBC Datasource
        public const string EntryIDDB_LDAP = "DB07";   //LDAP Datasource
        public const string EntryIDDB_LDAPActiveDirectory = "DB08";   //LDAP ActiveDirectory
        public const string EntryIDDB_TobitDavid = "DB09";   //Tobit David Datasource
        public const string EntryIDDB_ADODatasource = "DB10";   //ADO Datasource
        /// <summary>
        /// DB11 has two names that hold the same string, so a comparison against either one gives
        /// the same result.
        /// </summary>
        public const string EntryIDDB_UCServer = "DB11";   //CtiServer
        /// <summary>
        /// Alias with the same value as EntryIDDB_UCServer. The switch below has only one case for
        /// DB11, because C# rejects two case labels with the same constant value.
        /// </summary>
        public const string EntryIDDB_CtiServer = "DB11";   //alias ucserver
        public const string EntryIDDB_AbacusAddressen = "DB12";   //Abacus Addressen
        public const string EntryIDDB_AbacusKontakte = "DB13";   //Abacus Kontakte
        public const string EntryIDDB_MicrosoftCRM1_SOAP = "DB14";   //Microsoft CRM 1 (SOAP)
        public const string EntryIDDB_PCDB_Dynamic = "DB15";   //PCDB DYNAMIC
        public const string EntryIDDB_PCDB_Phonebooks = "DB16";   //PCDB PHONEBOOKS
        public const string EntryIDDB_PCDB_StepAhead = "DB17";   //PCDB StepAhead
        public const string EntryIDDB_PCDB_ClientFunction = "DB18";   //PCDB ClientFunction
        public const string EntryIDDB_PCDB_DatevOCompact = "DB19";   //PCDB DatevOCompact
        public const string EntryIDDB_PCDB_DatevOClassic = "DB20";   //PCDB DatevOClassic
        public const string EntryIDDB_PCDB_DatevOComfort = "DB21";   //PCDB DatevOComfort
        public const string EntryIDDB_PCDB_PBX = "DB22";   //PCDB PBX
        public const string EntryIDDB_Federation = "DB23";   //Federation
        public const string EntryIDDB_PCDB_SDK = "DB24";   //PCDB SDK
        public const string EntryIDDB_PCDB_DatevSDD = "DB25";   //PCDB DatevSDD
        public const string EntryIDDB_PCDB_Favorites = "DB26";   //PCDB Favorites
        public const string EntryIDDB_PCDB_SQLite = "DB27";   //PCDB SQLite
        public const string EntryIDDB_PCDB_Meta4 = "DB28";   //PCDB Meta4
        public const string EntryIDDB_MobilePhonebook = "DB29";   //PCDB Mobile Phonebook
        public const string EntryIDDB_VCF = "DB30";   //PCDB VCF
        public const string EntryIDDB_PCDB_ExactOnline = "DB31";   //PCDB ExactOnline
        public const string EntryIDDB_PCDB_ECOMContact = "DB32";   //PCDB IECOMContact
        public const string EntryIDDB_PCDB_FerrariWebService = "DB33";   //PCDB Ferrari-WebService
        public const string EntryIDDB_PCDB_MERGECONTACTS = "DB34";   //PCDB Merge-Contacts
        public const string EntryIDDB_PCDB_ANONYMOUS = "DB35";   //PCDB AnonymousContact
        public const string EntryIDDB_PCDB_MOBILEDEVICE = "DB36";   //PCDB Mobile Device (Bluetooth)
        public const string EntryIDDB_PCDB_EWS = "DB37";   //PCDB EWSAddIn
        public const string EntryIDDB_PCDB_WINDOWSSTORE = "DB38";   //PCDB WindowsContactsAddIn
        public const string EntryIDDB_PCDB_GOOGLE = "DB39";   //PCDB GoogleAddIn
        /// <summary>
        /// DB99 stands apart from the DB01–DB39 run. Identifiers in the gap, such as DB40, have no
        /// constant and reach the switch's default branch.
        /// </summary>
        public const string EntryIDDB_PCDB_Text = "DB99";   //PCDB Text


        /// <summary>
        /// Returns a readable label for an identifier; for example "DB07" gives "LDAP Datasource".
        /// Each known constant has its own case, and any other non-blank input still produces a
        /// non-empty label.
        /// </summary>
        public static string GetEntryStoreIDFromDBID(string sEntryDBID)
        {
            // Null, empty and whitespace-only input return string.Empty instead of a "PCDB "
            // label. This guard also keeps the Trim call below from running on null.
            if (string.IsNullOrWhiteSpace(sEntryDBID))
                return string.Empty;

            // Makes matching tolerant of padding and letter case. For example, " db07 " becomes
            // "DB07" and maps to "LDAP Datasource".
            string sEntryDBIDUpper = sEntryDBID.Trim().ToUpper();
            string sEntryIDDbNameResult = string.Empty;
            // A C# string switch compares ordinally and case-sensitively, which is why the input
            // is upper-cased above.
            switch (sEntryDBIDUpper)
            {
                case EntryIDDB_ProCallExpress22:
                    sEntryIDDbNameResult = "ProCall Express 2.2";
                    break;
                case EntryIDDB_WindowsAddressbook:   //Windows Addressbook
                    sEntryIDDbNameResult = "Windows Addressbook";
                    break;
                case EntryIDDB_MapiExchange:   //Exchange (Mapi)
                    sEntryIDDbNameResult = "Exchange (Mapi)";
                    break;
                case EntryIDDB_MapiPersonalAddressbook:   //Mapi Addressbook (Personal Adressbook)
                    sEntryIDDbNameResult = "Mapi Addressbook (Personal Adressbook)";
                    break;
                case EntryIDDB_LotusNotes:   //IBM Notes Datasource
                    sEntryIDDbNameResult = "IBM Notes Datasource";
                    break;
                case EntryIDDB_ODBC:   //ODBC Datasource
                    sEntryIDDbNameResult = "ODBC Datasource";
                    break;
                case EntryIDDB_LDAP:   //LDAP Datasource
                    sEntryIDDbNameResult = "LDAP Datasource";
                    break;
                case EntryIDDB_LDAPActiveDirectory:   //LDAP ActiveDirectory
                    sEntryIDDbNameResult = "LDAP ActiveDirectory";
                    break;
                case EntryIDDB_TobitDavid:   //Tobit David Datasource
                    sEntryIDDbNameResult = "Tobit David Datasource";
                    break;
                case EntryIDDB_ADODatasource:   //ADO Datasource
                    sEntryIDDbNameResult = "ADO Datasource";
                    break;
                // This is the only DB11 case. It also covers EntryIDDB_CtiServer, since both
                // constants hold "DB11", and returns "CtiServer".
                case EntryIDDB_UCServer:   //CtiServer 
                    sEntryIDDbNameResult = "CtiServer";
                    break;
                case EntryIDDB_AbacusAddressen:   //Abacus Addressen
                    sEntryIDDbNameResult = "Abacus Addressen";
                    break;
                case EntryIDDB_AbacusKontakte:   //Abacus Kontakte
                    sEntryIDDbNameResult = "Abacus Kontakte";
                    break;
                case EntryIDDB_MicrosoftCRM1_SOAP:   //Microsoft CRM 1 (SOAP)
                    sEntryIDDbNameResult = "Microsoft CRM 1 (SOAP)";
                    break;
                case EntryIDDB_PCDB_Dynamic:   //PCDB DYNAMIC
                    sEntryIDDbNameResult = "PCDB DYNAMIC";
                    break;
                case EntryIDDB_PCDB_Phonebooks:   //PCDB PHONEBOOKS
                    sEntryIDDbNameResult = "PCDB PHONEBOOKS";
                    break;
                case EntryIDDB_PCDB_StepAhead:   //PCDB StepAhead
                    sEntryIDDbNameResult = "PCDB StepAhead";
                    break;
                case EntryIDDB_PCDB_ClientFunction:   //PCDB ClientFunction
                    sEntryIDDbNameResult = "PCDB ClientFunction";
                    break;
                case EntryIDDB_PCDB_DatevOCompact:   //PCDB DatevOCompact
                    sEntryIDDbNameResult = "PCDB DatevOCompact";
                    break;
                case EntryIDDB_PCDB_DatevOClassic:   //PCDB DatevOClassic
                    sEntryIDDbNameResult = "PCDB DatevOClassic";
                    break;
                case EntryIDDB_PCDB_DatevOComfort:   //PCDB DatevOComfort
                    sEntryIDDbNameResult = "PCDB DatevOComfort";
                    break;
                case EntryIDDB_PCDB_PBX:   //PCDB PBX
                    sEntryIDDbNameResult = "PCDB PBX";
                    break;
                case EntryIDDB_Federation:   //Federation
                    sEntryIDDbNameResult = "Federation";
                    break;
                case EntryIDDB_PCDB_SDK:   //PCDB SDK
                    sEntryIDDbNameResult = "PCDB SDK";
                    break;
                case EntryIDDB_PCDB_DatevSDD:   //PCDB DatevSDD
                    sEntryIDDbNameResult = "PCDB DatevSDD";
                    break;
                case EntryIDDB_PCDB_Favorites:   //PCDB Favorites
                    sEntryIDDbNameResult = "PCDB Favorites";
                    break;
                case EntryIDDB_PCDB_SQLite:   //PCDB SQLite
                    sEntryIDDbNameResult = "PCDB SQLite";
                    break;
                case EntryIDDB_PCDB_Meta4:   //PCDB Meta4
                    sEntryIDDbNameResult = "PCDB Meta4";
                    break;
                case EntryIDDB_MobilePhonebook:   //PCDB Mobile Phonebook
                    sEntryIDDbNameResult = "PCDB Mobile Phonebook";
                    break;
                case EntryIDDB_VCF:   //PCDB VCF
                    sEntryIDDbNameResult = "PCDB VCF";
                    break;
                case EntryIDDB_PCDB_ExactOnline:   //PCDB ExactOnline
                    sEntryIDDbNameResult = "PCDB ExactOnline";
                    break;
                case EntryIDDB_PCDB_ECOMContact:   //PCDB IECOMContact
                    sEntryIDDbNameResult = "PCDB IECOMContact";
                    break;
                case EntryIDDB_PCDB_FerrariWebService:   //PCDB Ferrari-WebService
                    sEntryIDDbNameResult = "PCDB Ferrari-WebService";
                    break;
                case EntryIDDB_PCDB_MERGECONTACTS:   //PCDB Merge-Contacts
                    sEntryIDDbNameResult = "PCDB Merge-Contacts";
                    break;
                case EntryIDDB_PCDB_ANONYMOUS:   //PCDB AnonymousContact
                    sEntryIDDbNameResult = "PCDB AnonymousContact";
                    break;
                case EntryIDDB_PCDB_MOBILEDEVICE:   //PCDB Mobile Device (Bluetooth)
                    sEntryIDDbNameResult = "PCDB Mobile Device (Bluetooth)";
                    break;
                // From DB37 to DB39 the labels put a space before "AddIn", as in "PCDB EWS AddIn".
                // They therefore differ from the text beside the constants above, so code that
                // compares labels must use these strings.
                case EntryIDDB_PCDB_EWS:
                    sEntryIDDbNameResult = "PCDB EWS AddIn";
                    break;
                case EntryIDDB_PCDB_WINDOWSSTORE:
                    sEntryIDDbNameResult = "PCDB WindowsContacts AddIn";
                    break;
                case EntryIDDB_PCDB_GOOGLE:
                    sEntryIDDbNameResult = "PCDB Google AddIn";
                    break;
                case EntryIDDB_PCDB_Text:
                    sEntryIDDbNameResult = "PCDB Text";
                    break;
                // Unknown identifiers are not rejected; the normalized text gets a "PCDB " prefix.
                // For example, " db40 " yields "PCDB DB40" and "abc" yields "PCDB ABC".
                default:
                    sEntryIDDbNameResult = "PCDB " + sEntryDBIDUpper;
                    break;
            }
            // Every path that reaches this line returns a non-empty string, because blank input
            // has already returned at the top.
            return sEntryIDDbNameResult;
        }
    }
}
