/*
 * Mirrors OnHistoChangeItem's HistoricItem interface parameter; ComVisible(false) hides it from
 * COM export.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComVisible(false)]
	public delegate void IHistoricEvents_OnHistoChangeItemEventHandler([MarshalAs(UnmanagedType.Interface)] HistoricItem Item);
}
