/*
 * Mirrors OnVisible's [In] short parameter; ComVisible(false) hides it from COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void ICCAOleServEvents_OnVisibleEventHandler([In] short Windows);
}
