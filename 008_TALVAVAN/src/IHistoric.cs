/*
 * Declares a dispatch interface with three members. GetItemByIndex takes a single int, while
 * GetItemById and RemoveItem identify an entry by an IdHigh and IdLow int pair, always in that
 * order. The HistoricItem results are marshaled as COM interface pointers, and RemoveItem returns
 * an int.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComImport]
	[Guid("34457140-B842-11D3-923D-0008C799EBB1")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IHistoric
	{
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		HistoricItem GetItemByIndex(int nIndex);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(5)]
		[return: MarshalAs(UnmanagedType.Interface)]
		HistoricItem GetItemById(int IdHigh, int IdLow);

		[DispId(6)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		int RemoveItem(int IdHigh, int IdLow);
	}
}
