/*
 * Declares four dispatch notifications with DispIds 1 to 4. OnQuit takes no data. OnServerStatus,
 * OnVisible and OnNewLanguageSet each pass a single value, of type ServerStatus, VisibleStatus and
 * Language respectively.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComImport]
	[Guid("95920305-7AFA-11D3-92BC-0008C799EBB1")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IApplicationEvents
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnQuit();

		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnServerStatus(ServerStatus Status);

		/// <summary>
		/// The attributes are listed in a different order than on the neighbouring members, but
		/// attribute order has no effect, so this member still binds by DispId 3.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(3)]
		void OnVisible(VisibleStatus Status);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnNewLanguageSet(Language LangId);
	}
}
