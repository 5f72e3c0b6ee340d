/*
 * Mirrors OnXDelay's [In] int parameter; ComVisible(false) hides it from COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void ICCAOleServEvents_OnXDelayEventHandler([In] int DelayID);
}
