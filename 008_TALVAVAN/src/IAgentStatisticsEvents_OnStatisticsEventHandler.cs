/*
 * Mirrors OnStatistics with its one [In] int parameter; ComVisible(false) hides it from COM
 * export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void IAgentStatisticsEvents_OnStatisticsEventHandler([In] int Status);
}
