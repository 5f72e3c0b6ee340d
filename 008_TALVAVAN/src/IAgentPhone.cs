/*
 * Declares the late-bound COM contract through which managed code drives an agent telephone.
 * Method calls cover logon and logoff, call handling, agent ready states, attaching correlator
 * data and starting or stopping recording, and each returns a VARIANT_BOOL marshalled to bool.
 * Indexed properties are exposed as get_/set_ method pairs. Each pair shares one DispId, because a
 * dispatch getter and setter differ only in the invoke flags, not in the id. Most are indexed by a
 * short connection number, and one is keyed by a string. Calls are matched to the server by DispId
 * rather than by declaration order, so the DispIds must stay as declared for calls to reach the
 * right members.
 */
namespace TALVAVAN {

    /// <summary>
    /// The short 0x1000 is the TypeLibTypeFlags.FDispatchable value, which marks the type as
    /// dispatch-capable in type-library terms. ComImport means no managed implementation exists:
    /// instances come from the COM runtime, and a cast to this interface succeeds only if the
    /// object reports the GUID given below. Changing that GUID breaks such casts.
    /// InterfaceIsIDispatch makes every member call go through IDispatch by DispId, so the vtable
    /// order of the declarations below carries no meaning.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(0x1000)))]
	[System.Runtime.InteropServices.ComImport()]
	[System.Runtime.InteropServices.GuidAttribute("B99E6414-8F09-11D1-9072-006008719609")]
	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface IAgentPhone {

        #region Methods
        /// Return Type: VARIANT_BOOL->int
        ///Agent: BSTR->wchar_t*
        ///Team: BSTR->wchar_t*
        ///Password: BSTR->wchar_t*
        [System.Runtime.InteropServices.DispIdAttribute(100)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool AgentLogon([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Agent, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Team, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Password);

        /// Return Type: VARIANT_BOOL->int
        ///Agent: BSTR->wchar_t*
        ///Team: BSTR->wchar_t*
        ///Password: BSTR->wchar_t*
        [System.Runtime.InteropServices.DispIdAttribute(101)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool AgentLogoff([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Agent, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Team, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Password);

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(102)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool AlternateCall();

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(103)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool AnswerCall();

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(104)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool ClearConnection();

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(105)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool ConferenceCall();

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(106)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool HoldCall();

        /// Return Type: VARIANT_BOOL->int
        ///Called: BSTR->wchar_t*
        [System.Runtime.InteropServices.DispIdAttribute(107)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool MakeCall([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Called);

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(108)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool ReconnectCall();

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(109)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool RetrieveCall();

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(110)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool TransferCall();

        /// Return Type: VARIANT_BOOL->int
        ///Cause: short
        [System.Runtime.InteropServices.DispIdAttribute(111)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool Ready(short Cause);

        /// Return Type: VARIANT_BOOL->int
        ///Cause: short
        [System.Runtime.InteropServices.DispIdAttribute(112)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool NotReady(short Cause);

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(113)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool WorkReady();

        /// Return Type: VARIANT_BOOL->int
        [System.Runtime.InteropServices.DispIdAttribute(114)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool WorkNotReady();

        /// Return Type: VARIANT_BOOL->int
        ///Called: BSTR->wchar_t*
        ///CorrelatorData: BSTR->wchar_t*
        [System.Runtime.InteropServices.DispIdAttribute(115)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool ConsultationCall([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Called, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string CorrelatorData);

        /// Return Type: VARIANT_BOOL->int
        ///CorrelatorData: BSTR->wchar_t*
        [System.Runtime.InteropServices.DispIdAttribute(116)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool AssociateData([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string CorrelatorData);

        /// Return Type: VARIANT_BOOL->int
        ///Comment: BSTR->wchar_t*
        [System.Runtime.InteropServices.DispIdAttribute(117)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool NiceStartRecord([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Comment);

        /// Return Type: VARIANT_BOOL->int
        ///Comment: BSTR->wchar_t*
        [System.Runtime.InteropServices.DispIdAttribute(118)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool NiceStopRecord([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Comment);
        #endregion
        #region Properties
        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(201)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_CallingDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(201)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_CallingDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(202)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_CalledDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(202)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_CalledDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(203)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_AlertingDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(203)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_AlertingDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(204)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_AnsweringDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(204)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_AnsweringDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(205)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_LastRedirectionDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(205)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_LastRedirectionDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(206)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_ReleasingDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(206)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_ReleasingDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(207)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DivertingDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(207)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_DivertingDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(208)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_FailingDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(208)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_FailingDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(209)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_HoldingDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(209)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_HoldingDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(210)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_QueuedDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(210)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_QueuedDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(211)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_RetrievingDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(211)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_RetrievingDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(212)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_TransferringDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(212)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_TransferringDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(213)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_TransferredDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(213)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_TransferredDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(214)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_ConferenceControllerDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(214)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_ConferenceControllerDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(215)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_AddedPartyDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(215)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_AddedPartyDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(216)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_NewDestinationDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(216)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_NewDestinationDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(217)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_TrunkUsedDevice(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(217)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_TrunkUsedDevice(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(218)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_CorrelatorData(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(218)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_CorrelatorData(short nConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///nHold: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(219)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_WithdrawCauseText(short nHold);

        /// Return Type: void
        ///nHold: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(219)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_WithdrawCauseText(short nHold, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///Team: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(220)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_AffectedTeamName(short Team);

        /// Return Type: void
        ///Team: short
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(220)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_AffectedTeamName(short Team, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: BSTR->wchar_t*
        ///lpszQMCDU: wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(221)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_TeamNameByQMCDU([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string lpszQMCDU);

        /// Return Type: void
        ///lpszQMCDU: wchar_t*
        ///p1: BSTR->wchar_t*
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(221)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_TeamNameByQMCDU([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string lpszQMCDU, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);

        /// Return Type: long
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(222)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        int get_EstimatedWaitingTime(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: long
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(222)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_EstimatedWaitingTime(short nConnection, int p1);

        /// Return Type: short
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(223)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        short get_PilotStatus(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(223)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_PilotStatus(short nConnection, short p1);

        /// Return Type: VARIANT_BOOL->int
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(224)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool get_PossibleTransfert(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: VARIANT_BOOL->int
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(224)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_PossibleTransfert(short nConnection, bool p1);

        /// Return Type: VARIANT_BOOL->int
        ///nConnection: short
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(225)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)]
        bool get_WaitingQueueSaturation(short nConnection);

        /// Return Type: void
        ///nConnection: short
        ///p1: VARIANT_BOOL->int
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(225)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void set_WaitingQueueSaturation(short nConnection, bool p1);
        #endregion
    }
}
