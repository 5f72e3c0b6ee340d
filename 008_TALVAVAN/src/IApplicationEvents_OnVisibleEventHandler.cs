/*
 * Mirrors OnVisible's single VisibleStatus parameter; ComVisible(false) hides it from COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void IApplicationEvents_OnVisibleEventHandler(VisibleStatus Status);
}
