/*
 * Declares a two-member dispatch interface, DispIds 19 and 20, each of which passes one BSTR
 * string to the COM object. AssociateData returns an int, and UpdateCorrelatorData returns a
 * VARIANT_BOOL surfaced as a managed bool.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("9C75F629-A17D-11D3-9318-0008C799EBB1")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface ICall
	{
		[DispId(19)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		int AssociateData([MarshalAs(UnmanagedType.BStr)] string pszData);

		[DispId(20)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool UpdateCorrelatorData([MarshalAs(UnmanagedType.BStr)] string pszData);
	}
}
