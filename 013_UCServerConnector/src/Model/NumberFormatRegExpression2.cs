/*
 * Like NumberFormatRegExpression, but also carries the bMatchReplace flag from the wire; instances
 * are built only by the internal constructor from the wire type.
 */
namespace UCServerConnector.Model
{
	public class NumberFormatRegExpression2
	{
		public bool bMatchReplace;
		internal OptionalParameters optionalParams;
		public string sReplace = "";
		public string sSearch = "";

		internal NumberFormatRegExpression2(ENetASNLibV4.AsnNumberFormatRegExpression2 asnObject)
		{
			sReplace = ENetCLRLib.Common.Asn1ToString(asnObject.u8sReplace);
			sSearch = ENetCLRLib.Common.Asn1ToString(asnObject.u8sSearch);
			bMatchReplace = asnObject.bMatchReplace.mValue;
			optionalParams = new OptionalParameters(asnObject.optionalParams);
		}
	};
}
