/*
 * An immutable request type and value pair that converts into its ASN form with the type cast to
 * int. Clone copies both fields and deep-clones the optional parameters when present, though
 * GetAsnObject sends only the type and the value.
 */
using ENetASNLibV4;
using System;

namespace UCServerConnector.Model
{
	internal class ContactStatusParameter : ICloneable
	{
		public E_CONTACTSTATUSREQUESTTYPE eType { get; private set; }

		public string sValue { get; private set; }

		private ContactStatusParameter()
		{
		}

		public ContactStatusParameter(E_CONTACTSTATUSREQUESTTYPE IN_eType, string IN_sValue)
		{
			this.eType = IN_eType;
			this.sValue = IN_sValue;
		}

		public object Clone()
		{
			return new ContactStatusParameter
			{
				eType = this.eType,
				sValue = this.sValue,
				optionalParams = (this.optionalParams != null) ? (OptionalParameters)this.optionalParams.Clone() : null
			};
		}

		internal AsnContactStatusParameter GetAsnObject()
		{
			return new AsnContactStatusParameter((int)this.eType, this.sValue);
		}

		private OptionalParameters optionalParams;
	}
}
