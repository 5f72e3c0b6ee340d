/*
 * Mirrors the empty OnConferenced signature; ComVisible(false) hides it from COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void IAgentPhoneEvents_OnConferencedEventHandler();
}
