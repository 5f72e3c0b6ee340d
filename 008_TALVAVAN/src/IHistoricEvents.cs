/*
 * Declares four dispatch notifications with DispIds 1 to 4. OnHistoNewItem and OnHistoChangeItem
 * pass a HistoricItem interface pointer. OnHistoDeleteItem passes only the IdHigh and IdLow pair,
 * in the same order that IHistoric.GetItemById and RemoveItem take it. OnRequestStatus pairs an
 * int requestId with a TServerErrorTypes value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("34457142-B842-11D3-923D-0008C799EBB1")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[ComImport]
	public interface IHistoricEvents
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnHistoNewItem([MarshalAs(UnmanagedType.Interface)] HistoricItem Item);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(2)]
		void OnHistoChangeItem([MarshalAs(UnmanagedType.Interface)] HistoricItem Item);

		/// <summary>
		/// Only the id pair is passed here, so a handler cannot read the removed item from this
		/// call and must match the pair against ids it already holds.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnHistoDeleteItem(int IdHigh, int IdLow);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnRequestStatus(int requestId, TServerErrorTypes Status);
	}
}
