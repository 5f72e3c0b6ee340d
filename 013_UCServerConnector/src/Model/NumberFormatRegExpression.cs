/*
 * Holds one search-and-replace pair received from the server, together with its optional
 * parameters; only the internal constructor creates instances, from the wire type.
 */
namespace UCServerConnector.Model
{
	public class NumberFormatRegExpression
	{
		internal OptionalParameters optionalParams;
		public string sReplace = "";
		public string sSearch = "";

		internal NumberFormatRegExpression(ENetASNLibV4.AsnNumberFormatRegExpression asnObject)
		{
			sReplace = ENetCLRLib.Common.Asn1ToString(asnObject.u8sReplace);
			sSearch = ENetCLRLib.Common.Asn1ToString(asnObject.u8sSearch);
			optionalParams = new OptionalParameters(asnObject.optionalParams);
		}
	};
}
