/*
 * Mirrors OnRequestStatus's int and TServerErrorTypes parameters; ComVisible(false) hides it from
 * COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void IHistoricEvents_OnRequestStatusEventHandler(int requestId, TServerErrorTypes Status);
}
