/*
 * Declares a callable COM dispatch interface: a client invokes Quit, XShell, five XDDE methods,
 * XDelay, Trace and SetDateAndTime, each by its DispId. String arguments cross as BSTR, and under
 * default COM marshaling the bool results arrive as VARIANT_BOOL. XDDEInitiate returns an int, and
 * XDDETerminate, XDDEExecute, XDDEPoke and XDDERequest each take an int named HConv. This matching
 * type is how a value obtained from the first call reaches the other four.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("B99E63F1-8F09-11D1-9072-006008719609")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface ICCAOleServ
	{
		[DispId(100)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void Quit();

		[DispId(103)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool XShell([MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.BStr)] string CmdLine);

		[DispId(104)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		int XDDEInitiate([MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.BStr)] string Topic);

		[DispId(105)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool XDDETerminate(int HConv);

		[DispId(106)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool XDDEExecute(int HConv, [MarshalAs(UnmanagedType.BStr)] string ExecCmd);

		[DispId(107)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool XDDEPoke(int HConv, [MarshalAs(UnmanagedType.BStr)] string Item, [MarshalAs(UnmanagedType.BStr)] string Data);

		/// <summary>
		/// The returned BSTR is converted to a managed string. The attribute order differs from the
		/// neighbouring members but does not change the binding.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(108)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string XDDERequest(int HConv, [MarshalAs(UnmanagedType.BStr)] string Item);

		/// <summary>
		/// Seconds and DelayID are both 16-bit shorts; ICCAOleServEvents.OnXDelay reports a DelayID
		/// as a 32-bit int, so any short value passed here fits there unchanged.
		/// </summary>
		[DispId(109)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool XDelay(short Seconds, short DelayID);

		/// <summary>
		/// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, so Data can be any
		/// VARIANT-compatible value, such as a number or a string.
		/// </summary>
		[DispId(110)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool Trace([MarshalAs(UnmanagedType.BStr)] string Text, [MarshalAs(UnmanagedType.Struct)] object Data);

		/// <summary>
		/// The date and time travel as one BSTR; this declaration imposes no format on it.
		/// </summary>
		[DispId(111)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool SetDateAndTime([MarshalAs(UnmanagedType.BStr)] string DateAndTime);
	}
}
