namespace UCServerConnector.Model
{
	using System;

	/// <summary>
	/// Remote-office redirection state. bEnabled is a view over iEnabled.
	/// </summary>
	public class RemoteOfficeState : ICloneable
	{
		public long iEnabled;
		public string sController;
		public string sDestination;
		private OptionalParameters optionalParams;

		public bool bEnabled
		{
			set
			{
				iEnabled = value ? 1 : 0;
			}
			// Only 1 reads as enabled; other non-zero values read false.
			get { return (iEnabled == 1) ? true : false; }
		}

		internal RemoteOfficeState()
		{
		}

		internal RemoteOfficeState(ENetASNLibV4.AsnRemoteOfficeState asnRemoteOfficeState)
		{
			optionalParams = new OptionalParameters(asnRemoteOfficeState.optionalParams);
			iEnabled = asnRemoteOfficeState.iEnabled.mValue;
			sController = ENetCLRLib.Common.Asn1ToString(asnRemoteOfficeState.u8sController);
			sDestination = ENetCLRLib.Common.Asn1ToString(asnRemoteOfficeState.u8sDestination);
		}

		public object Clone()
        {
			// The shallow copy shares nothing mutable except optionalParams, which is cloned
			// separately. A null optionalParams, as after the parameterless constructor,
			// stays null in the copy.
			RemoteOfficeState ret = (RemoteOfficeState)MemberwiseClone();
			ret.optionalParams = optionalParams != null ? (OptionalParameters)optionalParams.Clone() : null;
			return ret;
		}
	}
}
