/*
 * Version codes on a long base; referencing V400 only raises a compiler warning.
 */
using System;

namespace UCServerConnector
{
	public enum ENETCTIVERSION : long
	{
		UNKNOWN = 0,
		[Obsolete("For temporary use only! property should be removed in next versions", false)]
		V400 = 22,
		V500 = 30
	}
}
