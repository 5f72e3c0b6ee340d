/*
 * Mirrors OnServerStatus's single ServerStatus parameter; ComVisible(false) hides it from COM
 * export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void IApplicationEvents_OnServerStatusEventHandler(ServerStatus Status);
}
