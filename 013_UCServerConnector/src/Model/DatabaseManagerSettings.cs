/*
 * Holds the database manager settings returned by the server, all as plain strings: where and how
 * to connect, which login to use, and a table name for each kind of stored record. The
 * parameterless constructor leaves every field null for callers to fill in. The internal
 * constructor converts each UTF-8 field of the ASN.1 result with Asn1ToString. This class has no
 * conversion back to ASN.1.
 */
namespace UCServerConnector.Model
{
    using ENetASNLibV4;
    using ENetCLRLib;

    public class DatabaseManagerSettings
    {
        public string sEngine;
        public string sServer;
        public string sFilePath;

        public string sLoginName;
        public string sPassword;
        public string sDatabaseName;
        public string sOfflineTable;
        public string sJournalTable;
        public string sTrackerTable;
        public string sConversationTable;
        public string sAppointmentTable;
        public string sTaskTable;

        public DatabaseManagerSettings()
        { }

        /// <summary>
        /// One-way conversion that copies fields one to one by matching name. A table added to the
        /// ASN.1 result needs its own field and assignment here, or its value is dropped.
        /// </summary>
        internal DatabaseManagerSettings(AsnGetDatabaseManagerSettingsResult asnDatabaseManagerSettingsResult)
        {
            this.sAppointmentTable = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sAppointmentTable );
            this.sConversationTable = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sConversationTable );
            this.sDatabaseName = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sDatabaseName );
            this.sEngine = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sEngine );
            this.sFilePath = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sFilePath );
            this.sJournalTable = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sJournalTable );
            this.sLoginName = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sLoginName );
            this.sOfflineTable = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sOfflineTable );
            this.sPassword = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sPassword );
            this.sServer = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sServer );
            this.sTaskTable = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sTaskTable );
            this.sTrackerTable = ENetCLRLib.Common.Asn1ToString( asnDatabaseManagerSettingsResult.u8sTrackerTable );
        }
    }
}
