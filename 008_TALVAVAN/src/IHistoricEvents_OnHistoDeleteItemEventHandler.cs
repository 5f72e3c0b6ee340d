/*
 * Mirrors OnHistoDeleteItem's IdHigh and IdLow ints; ComVisible(false) hides it from COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void IHistoricEvents_OnHistoDeleteItemEventHandler(int IdHigh, int IdLow);
}
