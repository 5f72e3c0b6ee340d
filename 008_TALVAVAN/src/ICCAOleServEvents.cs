/*
 * Declares four dispatch notifications with DispIds 1 to 4. OnQuit takes no data. OnVisible and
 * OnServersStatus each pass a 16-bit short, and OnXDelay passes a 32-bit int.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("B99E63F3-8F09-11D1-9072-006008719609")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface ICCAOleServEvents
	{
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(1)]
		void OnQuit();

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(2)]
		void OnVisible([In] short Windows);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnServersStatus([In] short Status);

		/// <summary>
		/// [In] marks each argument as flowing only toward the sink, so a handler that changes its
		/// copy sends nothing back.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnXDelay([In] int DelayID);
	}
}
