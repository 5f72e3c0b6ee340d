/*
 * Makes a creatable COM component usable from managed code. None of the class's methods has a
 * managed body: each one is an extern InternalCall stub that the runtime hands to the COM object,
 * tagged with a DispId. The commands numbered 100 to 118 act on the agent's phone, and each
 * returns a bool produced by the component. The get_/set_ pairs numbered 201 to 225 read and write
 * indexed values that the component holds. The class has no managed fields, so all agent and call
 * state lives in the COM object, and it implements IAgentPhoneEvents_Event so that handlers attach
 * to the component's IAgentPhoneEvents source.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	[ComImport]
	[Guid("B99E6416-8F09-11D1-9072-006008719609")]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComSourceInterfaces(typeof(IAgentPhoneEvents))]
	public partial class AgentPhoneClass : IAgentPhone, AgentPhone, IAgentPhoneEvents_Event
	{
		/// <summary>
		/// The managed side does no checking. A null or empty Agent, Team or Password goes straight
		/// to the component as a BSTR, and the caller learns the outcome only from the returned
		/// bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(100)]
		public virtual extern bool AgentLogon([MarshalAs(UnmanagedType.BStr)] string Agent, [MarshalAs(UnmanagedType.BStr)] string Team, [MarshalAs(UnmanagedType.BStr)] string Password);
		/// <summary>
		/// Takes the same three strings as AgentLogon, but nothing here links the two calls.
		/// Passing the values used at logon is up to the caller, and no managed state records that
		/// a logon happened.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(101)]
		public virtual extern bool AgentLogoff([MarshalAs(UnmanagedType.BStr)] string Agent, [MarshalAs(UnmanagedType.BStr)] string Team, [MarshalAs(UnmanagedType.BStr)] string Password);
		/// <summary>
		/// The commands from here through TransferCall take no argument, so whichever call they
		/// affect is chosen inside the component. Nothing in this class enforces an order, such as
		/// answering before holding or holding before retrieving.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(102)]
		public virtual extern bool AlternateCall();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(103)]
		public virtual extern bool AnswerCall();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(104)]
		public virtual extern bool ClearConnection();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(105)]
		public virtual extern bool ConferenceCall();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(106)]
		public virtual extern bool HoldCall();
		/// <summary>
		/// The Called destination is the only input and gets no managed validation, so any format
		/// rules for it are whatever the component applies.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(107)]
		public virtual extern bool MakeCall([MarshalAs(UnmanagedType.BStr)] string Called);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(108)]
		public virtual extern bool ReconnectCall();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(109)]
		public virtual extern bool RetrieveCall();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(110)]
		public virtual extern bool TransferCall();
		/// <summary>
		/// Cause is a 16-bit value passed through unchanged; its meaning is defined by the
		/// component, not by this code.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(111)]
		public virtual extern bool Ready(short Cause);
		/// <summary>
		/// Takes the same short Cause as Ready, so one short variable can feed either call.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(112)]
		public virtual extern bool NotReady(short Cause);
		/// <summary>
		/// Unlike Ready and NotReady above, WorkReady and WorkNotReady take no Cause, so they
		/// cannot send a reason value.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(113)]
		public virtual extern bool WorkReady();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(114)]
		public virtual extern bool WorkNotReady();
		/// <summary>
		/// The two strings are sent as separate BSTRs in the order shown. Both are strings, so
		/// swapping Called and CorrelatorData at a call site still compiles but sends the
		/// destination as correlator data.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(115)]
		public virtual extern bool ConsultationCall([MarshalAs(UnmanagedType.BStr)] string Called, [MarshalAs(UnmanagedType.BStr)] string CorrelatorData);
		/// <summary>
		/// Sends CorrelatorData without placing a call, so the data reaches the component on its
		/// own rather than with a destination as in ConsultationCall.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(116)]
		public virtual extern bool AssociateData([MarshalAs(UnmanagedType.BStr)] string CorrelatorData);
		/// <summary>
		/// NiceStartRecord and NiceStopRecord each take a Comment string. No managed state tracks
		/// whether a start was later followed by a stop.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(117)]
		public virtual extern bool NiceStartRecord([MarshalAs(UnmanagedType.BStr)] string Comment);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(118)]
		public virtual extern bool NiceStopRecord([MarshalAs(UnmanagedType.BStr)] string Comment);

		/// <summary>
		/// Two SpecialName methods with the same DispId 201 are the get and put accessors of one
		/// indexed COM property. C# allows no named property with an argument, so callers invoke
		/// get_CallingDevice(n) and set_CallingDevice(n, value) directly. For example,
		/// set_CallingDevice(1, s) followed by get_CallingDevice(1) sends both calls to DispId 201
		/// with index 1.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(201)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_CallingDevice(short nConnection);
		/// <summary>
		/// The index comes before the new value, as in the COM put form. Changing that order would
		/// no longer match the component's signature for this property.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(201)]
		public virtual extern void set_CallingDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		/// <summary>
		/// Has the same shape as CallingDevice: a short connection index picks the entry, and the
		/// string comes back as a BSTR turned into a managed string.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(202)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_CalledDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(202)]
		public virtual extern void set_CalledDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(203)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_AlertingDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(203)]
		public virtual extern void set_AlertingDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(204)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_AnsweringDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(204)]
		public virtual extern void set_AnsweringDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(205)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_LastRedirectionDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(205)]
		public virtual extern void set_LastRedirectionDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(206)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_ReleasingDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(206)]
		public virtual extern void set_ReleasingDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(207)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_DivertingDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(207)]
		public virtual extern void set_DivertingDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(208)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_FailingDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(208)]
		public virtual extern void set_FailingDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(209)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_HoldingDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(209)]
		public virtual extern void set_HoldingDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(210)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_QueuedDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(210)]
		public virtual extern void set_QueuedDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(211)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_RetrievingDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(211)]
		public virtual extern void set_RetrievingDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(212)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_TransferringDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(212)]
		public virtual extern void set_TransferringDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(213)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_TransferredDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(213)]
		public virtual extern void set_TransferredDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(214)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_ConferenceControllerDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(214)]
		public virtual extern void set_ConferenceControllerDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(215)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_AddedPartyDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(215)]
		public virtual extern void set_AddedPartyDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(216)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_NewDestinationDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(216)]
		public virtual extern void set_NewDestinationDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(217)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_TrunkUsedDevice(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(217)]
		public virtual extern void set_TrunkUsedDevice(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		/// <summary>
		/// Every property from DispId 201 to 218 uses this nConnection index with a string value. A
		/// new one added in this range should follow the same pattern: a get/set pair that shares
		/// one DispId.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(218)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_CorrelatorData(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(218)]
		public virtual extern void set_CorrelatorData(short nConnection, [MarshalAs(UnmanagedType.BStr)] string value);

		/// <summary>
		/// This property is indexed by nHold rather than nConnection. The index is still a short
		/// passed through unchanged, and the value is still a BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(219)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_WithdrawCauseText(short nHold);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(219)]
		public virtual extern void set_WithdrawCauseText(short nHold, [MarshalAs(UnmanagedType.BStr)] string value);

		/// <summary>
		/// AffectedTeamName uses a short Team index, whereas TeamNameByQMCDU below uses a string
		/// key, so the two team lookups need different kinds of input.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(220)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_AffectedTeamName(short Team);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(220)]
		public virtual extern void set_AffectedTeamName(short Team, [MarshalAs(UnmanagedType.BStr)] string value);

		/// <summary>
		/// The key is a BSTR, so the lookup is by text. Any key the component does not recognise is
		/// dealt with inside the component; there is no managed fallback.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(221)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_TeamNameByQMCDU([MarshalAs(UnmanagedType.BStr)] string lpszQMCDU);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(221)]
		public virtual extern void set_TeamNameByQMCDU([MarshalAs(UnmanagedType.BStr)] string lpszQMCDU, [MarshalAs(UnmanagedType.BStr)] string value);

		/// <summary>
		/// From here on the values are no longer strings. EstimatedWaitingTime is a 32-bit int per
		/// connection, and the code states no unit for it.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(222)]
		public virtual extern int get_EstimatedWaitingTime(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(222)]
		public virtual extern void set_EstimatedWaitingTime(short nConnection, int value);

		/// <summary>
		/// PilotStatus is a short per connection. No mapping of its values exists here, so callers
		/// must interpret them.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(223)]
		public virtual extern short get_PilotStatus(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(223)]
		public virtual extern void set_PilotStatus(short nConnection, short value);

		/// <summary>
		/// Transfert is spelled as it stands in the member name. Callers reach the property through
		/// get_PossibleTransfert and set_PossibleTransfert, and the value is a bool per connection.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(224)]
		public virtual extern bool get_PossibleTransfert(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(224)]
		public virtual extern void set_PossibleTransfert(short nConnection, bool value);

		/// <summary>
		/// WaitingQueueSaturation closes the run at DispId 225. Like every property above, it also
		/// has a setter, so a write goes to the component the same way a read does.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(225)]
		public virtual extern bool get_WaitingQueueSaturation(short nConnection);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(225)]
		public virtual extern void set_WaitingQueueSaturation(short nConnection, bool value);
	}
}
