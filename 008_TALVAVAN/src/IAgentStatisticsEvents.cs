/*
 * Declares a one-member dispatch interface whose OnStatistics notification, DispId 1, delivers a
 * single 32-bit int marked [In]. The sink therefore receives the value but cannot pass one back
 * through it.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("A4BE639A-925B-11D1-9072-006008719609")]
	[ComImport]
	public interface IAgentStatisticsEvents
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void OnStatistics([In] int Status);
	}
}
