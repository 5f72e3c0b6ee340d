/*
 * Mirrors the parameterless OnQuit notification; ComVisible(false) hides it from COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void ICCAOleServEvents_OnQuitEventHandler();
}
