/*
 * Holds the filter for a journal search. GetAsnObject converts it to the wire type, turning dates
 * into OLE Automation values and the flag enum into a 32-bit bit string.
 */
namespace UCServerConnector.Model
{
	using System;
	using System.Collections;
	using System.Collections.Generic;

	public class NetDatabaseJournalFindOptions
	{
		public E_JOURNAL_FILTER_FLAGS bsFlags;
		/// <summary>
		/// -1 is the default entry limit written to the wire.
		/// </summary>
		public long lMaxNumEntries = -1;
		private OptionalParameters optionalParams = new OptionalParameters();
		/// <summary>
		/// DateTime.MinValue becomes OLE date 0 in ToOADate, so an unset bound is sent as zero.
		/// </summary>
		public DateTime dateStartTimeFrom = DateTime.MinValue;
		public DateTime dateStartTimeTo = DateTime.MinValue;
		public string sCompanyName = "";
		public string sContactName = "";
		public string sFilterText = "";
		public List<string> slistLineUserNames = new List<string>();
		public List<string> slistPhoneNumber = new List<string>();

		public NetDatabaseJournalFindOptions()
		{
		}

		internal ENetASNLibV4.AsnNetDatabaseJournalFindOptions GetAsnObject()
		{
			ENetASNLibV4.AsnNetDatabaseJournalFindOptions newAsnObject = new ENetASNLibV4.AsnNetDatabaseJournalFindOptions();
			newAsnObject.iMaxNumEntries = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lMaxNumEntries);
			newAsnObject.stStartTimeFrom = new ENetASNLibV4.AsnSystemTime(dateStartTimeFrom.ToOADate());
			newAsnObject.stStartTimeTo = new ENetASNLibV4.AsnSystemTime(dateStartTimeTo.ToOADate());
			newAsnObject.u8sCompanyName = ENetCLRLib.Common.EnsureAsn1String(sCompanyName);
			newAsnObject.u8sContactName = ENetCLRLib.Common.EnsureAsn1String(sContactName);
			newAsnObject.u8sFilterText = ENetCLRLib.Common.EnsureAsn1String(sFilterText);
			newAsnObject.u8slistLineUserNames = Common.StringListToASN1(slistLineUserNames);
			newAsnObject.u8slistPhoneNumber = Common.StringListToASN1(slistPhoneNumber);
			// The flags are narrowed to 32 bits, and BitArray maps bit 0 of the int to index 0. A
			// flag value of 5 therefore sets indices 0 and 2.
			int[] Values = { (int)(long)bsFlags };
			BitArray Ray = new BitArray(Values);
			newAsnObject.bsFlags = new ENetASNLibV4.AsnNetDatabaseJournalFilterFlags(Ray);
			return newAsnObject;
		}
	}
}
