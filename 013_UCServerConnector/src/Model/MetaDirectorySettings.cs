/*
 * Moves meta directory connection settings between the wire type and plain public fields. The
 * internal constructor reads every wire field and derives bMetaUseUserAccount from the
 * UseUserAccount optional parameter. GetAsnObject writes the wire fields back. Switches such as
 * lMetaEnabled stay raw longs rather than bools.
 */
namespace UCServerConnector.Model
{
	public class MetaDirectorySettings
	{
		public long lMetaEnabled;
		public long lMetaPort;
		public string sMetaServer;
		public string sBaseDN;
		public long lMetaForceSSL;
		public long lMetaUseAccount;
		public string sMetaUser;
		public E_META_DIRECTORY_PASSWORD_ENCRYPTION ePasswordEncryption;
		public string sMetaPassword;
		public long lMetaUseInServer;
		public long lMetaUseInClient;
		public bool bMetaUseUserAccount;
		internal OptionalParameters optionalParams = new OptionalParameters();

		/// <summary>
		/// Leaves strings null, numbers zero and bMetaUseUserAccount false.
		/// </summary>
		public MetaDirectorySettings()
		{
		}

		internal MetaDirectorySettings(ENetASNLibV4.AsnMetaDirectorySettings asnMetaDirectorySettings)
		{
			lMetaEnabled = asnMetaDirectorySettings.iMetaEnabled.mValue;
			lMetaPort = asnMetaDirectorySettings.iMetaPort.mValue;
			sMetaServer = ENetCLRLib.Common.Asn1ToString(asnMetaDirectorySettings.u8sMetaServer);
			sBaseDN = ENetCLRLib.Common.Asn1ToString(asnMetaDirectorySettings.u8sBaseDN);
			lMetaForceSSL = asnMetaDirectorySettings.iMetaForceSSL.mValue;
			lMetaUseAccount = asnMetaDirectorySettings.iMetaUseAccount.mValue;
			sMetaUser = ENetCLRLib.Common.Asn1ToString(asnMetaDirectorySettings.u8sMetaUser);
			// Read from the wire; GetAsnObject sends this value back with the password.
			ePasswordEncryption = (E_META_DIRECTORY_PASSWORD_ENCRYPTION)(long)asnMetaDirectorySettings.ePasswordEncryption.mValue;
			sMetaPassword = ENetCLRLib.Common.Asn1ToString(asnMetaDirectorySettings.u8sMetaPassword);
			lMetaUseInServer = asnMetaDirectorySettings.iMetaUseInServer.mValue;
			lMetaUseInClient = asnMetaDirectorySettings.iMetaUseInClient.mValue;
			optionalParams = new OptionalParameters(asnMetaDirectorySettings.optionalParams);

			// Stays false when the UseUserAccount parameter is absent.
			bMetaUseUserAccount = false;

			if (optionalParams != null)
            {
				OptionalParamValue ParamValue = optionalParams.GetParamValue("UseUserAccount");
                if (ParamValue != null)
                {
                    // The element is unboxed to long, so a boxed value of any other type throws
                    // InvalidCastException; any nonzero value means true.
                    bMetaUseUserAccount = ((long)(ParamValue.GetElement()) != 0);
                }
            }
		}

		/// <summary>
		/// Neither bMetaUseUserAccount nor optionalParams is written, so changes to them stay local
		/// and are not sent.
		/// </summary>
		internal ENetASNLibV4.AsnMetaDirectorySettings GetAsnObject()
		{
			ENetASNLibV4.AsnMetaDirectorySettings newAsnObject = new ENetASNLibV4.AsnMetaDirectorySettings()
			{
				iMetaEnabled = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lMetaEnabled),
				iMetaPort = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lMetaPort),
				u8sMetaServer = ENetCLRLib.Common.EnsureAsn1String(sMetaServer),
				u8sBaseDN = ENetCLRLib.Common.EnsureAsn1String(sBaseDN),
				iMetaForceSSL = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lMetaForceSSL),
				iMetaUseAccount = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lMetaUseAccount),
				u8sMetaUser = ENetCLRLib.Common.EnsureAsn1String(sMetaUser),
				ePasswordEncryption = new ENetASNLibV4.AsnMetaDirectoryPasswordEncryption((int)this.ePasswordEncryption),
				u8sMetaPassword = ENetCLRLib.Common.EnsureAsn1String(sMetaPassword),
				iMetaUseInServer = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lMetaUseInServer),
				iMetaUseInClient = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lMetaUseInClient)
			};
			return newAsnObject;
		}
	}
}
