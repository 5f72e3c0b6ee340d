Imports System.Runtime.InteropServices
Imports SyteTra.TK
Imports SyteTra.TK.TAPI
Imports SyteTra.TK.TAPI.ECSTA

''' <summary>
''' The TAPI line of SyteTra (T_Line, T_CALL, T_Agent_RALLAREX4400) used through I_CTI, over the
''' tapi32 stand-in stubs/TAPI (libtapi32.so beside SyteTra.dll). One line serves all tests,
''' as one TAPI session serves the program.
''' </summary>
Public Class TelephonyTests

    ''' <summary>The stand-in's test hook: offers an incoming call, returns its handle.</summary>
    <DllImport("libtapi32.so", CharSet:=CharSet.Ansi)>
    Private Shared Function tapistub_offer(ByVal caller As String, ByVal called As String) As Integer
    End Function

    ''' <summary>The stand-in's test hook: the remote party of the call hangs up.</summary>
    <DllImport("libtapi32.so")>
    Private Shared Function tapistub_hangup(ByVal hCall As Integer) As Integer
    End Function

    ''' <summary>
    ''' Shared by all tests: Line creates, initialises and opens it once and nothing here closes it,
    ''' so every test must leave the line without calls.
    ''' </summary>
    Private Shared _Line As T_Line

    ''' <summary>
    ''' Created on first use; RemoveExternalPrefix "0" joins country 49 and area 9544 in deciding
    ''' the dialled forms. Initialize and Open return Nothing when they succeed, which the asserts
    ''' require.
    ''' </summary>
    Private Shared Function Line() As I_CTI
        If _Line Is Nothing Then
            _Line = New T_Line(New TKSetting With {.CountryCode = "49", .AreaCode = "9544", .RemoveExternalPrefix = "0"})
            Assert.Null(_Line.Initialize())
            Assert.Null(_Line.Open(0))
        End If
        Return _Line
    End Function

    ''' <summary>
    ''' Polls Condition every 20 ms and pumps the message queue with Application.DoEvents so that
    ''' events and timers of the UI thread can run; after Seconds (default 10) it throws a
    ''' TimeoutException carrying What.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal Condition As Func(Of Boolean), ByVal What As String, Optional ByVal Seconds As Integer = 10)
        Dim Until As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Until Then Throw New TimeoutException(What)
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' A call not in Calls counts as IDLE, so a wait for another state keeps polling until the call
    ''' shows up.
    ''' </summary>
    Private Shared Function State(ByVal CTI As I_CTI, ByVal CallID As String) As I_CTI.CallStates
        Dim C As I_Call = CTI.Calls(CallID)
        If C Is Nothing Then Return I_CTI.CallStates.IDLE
        Return C.State
    End Function

    ''' <summary>
    ''' The hook is given an empty called number; its returned handle, as text, is the ID the line
    ''' files the call under, as State finds it by that ID.
    ''' </summary>
    Private Shared Function Offer(ByVal CTI As I_CTI, ByVal Caller As String) As String
        Dim CallID As String = CStr(tapistub_offer(Caller, ""))
        WaitFor(Function() State(CTI, CallID) = I_CTI.CallStates.OFFERING, "offered call")
        Return CallID
    End Function

    ''' <summary>
    ''' TakeCall only starts answering; waiting for TALKING makes sure the answer has arrived before
    ''' the caller goes on.
    ''' </summary>
    Private Shared Sub Answer(ByVal CTI As I_CTI, ByVal CallID As String)
        CTI.TakeCall(CallID)
        WaitFor(Function() State(CTI, CallID) = I_CTI.CallStates.TALKING, "answered call")
    End Sub

    <Fact>
    Public Sub DeviceListListsTheDeviceAndTheLineOpens()
        Dim CTI As I_CTI = Line()
        Dim Listed As New List(Of String)
        ' Show_DeviceSelection blocks while its dialog is open, so a timer ticking on the message
        ' loop finds the DeviceList control, records each row's subitems joined by "|", selects
        ' the first row and clicks cmdOK.
        Dim Picker As New Timer With {.Interval = 200}
        AddHandler Picker.Tick,
            Sub()
                For Each F As Form In Application.OpenForms
                    Dim List = F.Controls.Find("DeviceList", True)
                    If List.Length = 0 Then Continue For
                    ' Stopped first, so a later tick cannot act on the dialog a second time.
                    Picker.Stop()
                    Dim LV As ListView = List(0)
                    For Each Item As ListViewItem In LV.Items
                        Listed.Add(String.Join("|", Item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text)))
                    Next
                    If LV.Items.Count > 0 Then LV.Items(0).Selected = True
                    CType(F.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                    Exit For
                Next
            End Sub
        Picker.Start()
        _Line.Show_DeviceSelection()

        ' Exactly one row is expected; after OK the line reports it as initialised and open, with
        ' address 201.
        Assert.Equal(1, Listed.Count)
        Assert.Contains("Simulated Line 201", Listed(0))
        Assert.True(CTI.IsInitialised)
        Assert.True(CTI.IsLineOpen)
        Assert.Equal("Simulated Line 201", CTI.LineName)
        Assert.Equal("201", CTI.LineAddressNumber)
        Assert.True(CTI.IsMakeCallPossible)
    End Sub

    <Fact>
    Public Sub MadeCallRingsIsConnectedAndDropped()
        Dim CTI As I_CTI = Line()
        Dim Seen As New List(Of I_CTI.CallStates)
        ' Events may come from another thread, hence the lock around Seen; events without a call
        ' are skipped.
        Dim Handler As I_CTI.CallStateChangedEventHandler =
            Sub(L, C)
                If C Is Nothing Then Return
                SyncLock Seen
                    Seen.Add(C.State)
                End SyncLock
            End Sub
        AddHandler CTI.CallStateChanged, Handler
        Try
            ' The number is converted for dialling with the line's settings (country 49, area 9544).
            CTI.MakeCall("+49 9544 123456", "", "")
            ' The wait uses ActiveCall because the test has no call ID for an outgoing call.
            WaitFor(Function() CTI.ActiveCall IsNot Nothing AndAlso CTI.ActiveCall.State = I_CTI.CallStates.TALKING, "connected call")
            Dim TheCall As I_Call = CTI.ActiveCall
            ' RINGING must have been reported on the way to TALKING.
            Assert.Contains(I_CTI.CallStates.RINGING, Seen)
            Assert.False(TheCall.Incoming)
            Assert.Equal("+499544123456", TheCall.CallingNumber)
            ' CallingNumber is the other party in both directions, DestinationNumber the own line.
            Assert.Equal("201", TheCall.DestinationNumber)
            Assert.True(CTI.IsReleaseCallPossible)

            ' Called with an empty ID; the wait requires that no call remains on the line
            ' afterwards.
            CTI.ReleaseCall("")
            WaitFor(Function() CTI.Calls.Count = 0, "dropped call")
        Finally
            RemoveHandler CTI.CallStateChanged, Handler
        End Try
    End Sub

    <Fact>
    Public Sub RemoteHangUpDisconnectsTheCallUntilItIsReleased()
        Dim CTI As I_CTI = Line()
        Dim CallID As String = Offer(CTI, "030444444")
        Answer(CTI, CallID)
        ' CInt reverses the CStr done in Offer to get the hook's handle back; the hook returns 0
        ' on success.
        Assert.Equal(0, tapistub_hangup(CInt(CallID)))
        WaitFor(Function() State(CTI, CallID) = I_CTI.CallStates.DISCONNECTED, "disconnected call")
        ' The line keeps the disconnected call as its active call until the agent releases it.
        Assert.Same(CTI.Calls(CallID), CTI.ActiveCall)
        Assert.True(CTI.IsReleaseCallPossible)
        CTI.ReleaseCall("")
        WaitFor(Function() CTI.Calls.Count = 0, "released call")
        ' Once released, the call is gone and ActiveCall is cleared.
        Assert.Null(CTI.ActiveCall)
    End Sub

    <Fact>
    Public Sub NumberThatTheRulesRejectIsNotDialled()
        Dim CTI As I_CTI = Line()
        ' Letters in the text make the static check fail for country 49 and area 9544.
        Assert.False(PhoneNumberConverter.IsPhoneNumber("Hotline 12a", "49", "9544", ""))
        ' No digits: the converter gives no number to call, so the line places no call; the next
        ' number in the queue is dialled in its converted form (other area: national prefix).
        CTI.MakeCall("Hotline", "", "")
        CTI.MakeCall("+49 30 123456", "", "")
        ' The only call can come from the second request, since Hotline gives no number to dial;
        ' the count confirms it.
        WaitFor(Function() CTI.Calls.Count > 0 AndAlso CTI.Calls.First().State = I_CTI.CallStates.TALKING, "connected call")
        Assert.Equal(1, CTI.Calls.Count)
        ' The call keeps the canonical form +4930123456, not the dialled form.
        Assert.Equal("+4930123456", CTI.Calls.First().CallingNumber)
        CTI.ReleaseCall("")
        WaitFor(Function() CTI.Calls.Count = 0, "dropped call")
    End Sub

    <Fact>
    Public Sub OfferedCallIsAnsweredHeldRetrievedAndDropped()
        Dim CTI As I_CTI = Line()
        Dim NewCalls As New List(Of String)
        ' NewCall may fire on another thread, so the list is locked while the ID is added.
        Dim NewCallHandler As I_CTI.NewCallEventHandler =
            Sub(L, C)
                SyncLock NewCalls
                    NewCalls.Add(C.CallId)
                End SyncLock
            End Sub
        AddHandler CTI.NewCall, NewCallHandler
        ' The status strip of the program binds its buttons to the line.
        Dim Form As New Form With {.Text = "CTI", .Width = 400, .Height = 80}
        Dim Strip As New ToolStrip()
        Dim MakeB As New ToolStripButton("Anrufen"), ReleaseB As New ToolStripButton("Auflegen"), TransferB As New ToolStripButton("Verbinden"), TakeB As New ToolStripButton("Annehmen")
        Strip.Items.AddRange({MakeB, ReleaseB, TransferB, TakeB})
        Dim Number As New TextBox With {.Dock = DockStyle.Bottom}
        Form.Controls.Add(Strip)
        Form.Controls.Add(Number)
        Form.Show()
        ' Built after the form is shown; disposed in Finally before the form closes, so no strip
        ' stays attached to the shared line after this test.
        Dim Buttons As New CTILine_StatusStrip(MakeB, ReleaseB, TransferB, TakeB, Number, Form, CTI, False)
        Try
            ' The international prefix with the own country 49 still gives the canonical
            ' +4930123456.
            Dim CallID As String = Offer(CTI, "0030123456")
            WaitFor(Function() NewCalls.Contains(CallID), "NewCall")
            Assert.True(CTI.Calls(CallID).Incoming)
            Assert.Equal("+4930123456", CTI.Calls(CallID).CallingNumber)
            ' While the call is offered the take button shows; after the answer, release shows and
            ' take hides.
            WaitFor(Function() TakeB.Visible, "take-call button shown")

            Answer(CTI, CallID)
            WaitFor(Function() ReleaseB.Visible And Not TakeB.Visible, "release button shown")

            CTI.HoldCall(CallID)
            WaitFor(Function() State(CTI, CallID) = I_CTI.CallStates.HELD, "held call")
            ' While HELD, the call reports that retrieving it is possible.
            Assert.True(CTI.Calls(CallID).IsUnHoldPossible)

            CTI.UnHoldCall(CallID)
            WaitFor(Function() State(CTI, CallID) = I_CTI.CallStates.TALKING, "retrieved call")

            CTI.ReleaseCall(CallID)
            WaitFor(Function() CTI.Calls.Count = 0, "dropped call")
        Finally
            RemoveHandler CTI.NewCall, NewCallHandler
            Buttons.Dispose()
            Form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StatusStripWithoutDialButtonShowsTheLinesStateFromTheStart()
        Dim CTI As I_CTI = Line()
        Dim CallID As String = Offer(CTI, "030666666")
        ' A strip without a dial button, as the panel's number box alone would have it.
        Dim Form As New Form With {.Text = "CTI", .Width = 400, .Height = 80}
        Dim Strip As New ToolStrip()
        Dim ReleaseB As New ToolStripButton("Auflegen"), TransferB As New ToolStripButton("Verbinden"), TakeB As New ToolStripButton("Annehmen")
        Strip.Items.AddRange({ReleaseB, TransferB, TakeB})
        Dim Number As New TextBox With {.Dock = DockStyle.Bottom}
        Form.Controls.Add(Strip)
        Form.Controls.Add(Number)
        Form.Show()
        Dim Buttons As CTILine_StatusStrip = Nothing
        Try
            ' Built while the call already rings, with Nothing for the dial button.
            Buttons = New CTILine_StatusStrip(Nothing, ReleaseB, TransferB, TakeB, Number, Form, CTI, False)
            ' No call event follows: the strip shows the ringing call by the refresh it queues itself.
            WaitFor(Function() TakeB.Visible And Not TransferB.Visible, "take-call button shown")
        Finally
            If Buttons IsNot Nothing Then Buttons.Dispose()
            Form.Close()
            ' Released in Finally after the strip is gone, so the shared line is empty for the
            ' next test.
            CTI.ReleaseCall(CallID)
            WaitFor(Function() CTI.Calls.Count = 0, "dropped call")
        End Try
    End Sub

    <Fact>
    Public Sub TwoCallsAreTransferredOrConferencedAndAnOfferedCallRedirected()
        Dim CTI As I_CTI = Line()
        ' Transfer: the held caller is joined to the consulted party, both leave the line.
        Dim First As String = Offer(CTI, "030111111")
        Answer(CTI, First)
        CTI.HoldCall(First)
        WaitFor(Function() State(CTI, First) = I_CTI.CallStates.HELD, "held call")
        ' True as the fourth argument makes a consultation call while First is held; the wait
        ' looks for an active call that is not First.
        CTI.MakeCall("222", "", "", True)
        WaitFor(Function() CTI.ActiveCall IsNot Nothing AndAlso CTI.ActiveCall.CallId <> First AndAlso CTI.ActiveCall.State = I_CTI.CallStates.TALKING, "consultation call")
        Assert.True(CTI.IsTransferCallPossible)
        ' Transfer joins the two calls and takes both off the line, so the count drops to 0.
        CTI.TransferCall()
        WaitFor(Function() CTI.Calls.Count = 0, "transferred calls")

        ' Conference: both parties stay, joined in a conference call.
        First = Offer(CTI, "030222222")
        Answer(CTI, First)
        CTI.HoldCall(First)
        WaitFor(Function() State(CTI, First) = I_CTI.CallStates.HELD, "held call")
        CTI.MakeCall("223", "", "", True)
        WaitFor(Function() CTI.ActiveCall IsNot Nothing AndAlso CTI.ActiveCall.CallId <> First AndAlso CTI.ActiveCall.State = I_CTI.CallStates.TALKING, "consultation call")
        Dim Second As String = CTI.ActiveCall.CallId
        ' Both calls must end CONFERENCED; each is then released by its own ID.
        CTI.ConferenceCall("", "")
        WaitFor(Function() State(CTI, First) = I_CTI.CallStates.CONFERENCED And State(CTI, Second) = I_CTI.CallStates.CONFERENCED, "conferenced calls")
        For Each C As I_Call In CTI.Calls
            CTI.ReleaseCall(C.CallId)
        Next
        WaitFor(Function() CTI.Calls.Count = 0, "dropped conference")

        ' Redirect: the offered call leaves the line towards the new destination.
        Dim Third As String = Offer(CTI, "030333333")
        ' Redirect is called on the offered call itself, before any answer.
        CTI.Calls(Third).Redirect("224")
        WaitFor(Function() CTI.Calls.Count = 0, "redirected call")
    End Sub

    <Fact>
    Public Sub BusyConsultationCallIsAFailedSubCall()
        Dim CTI As I_CTI = Line()
        Dim Failed As I_Call = Nothing
        Dim Handler As I_CTI.CallStateChangedEventHandler =
            Sub(L, C)
                If C IsNot Nothing AndAlso C.State = I_CTI.CallStates.SubCall_failed Then Failed = C
            End Sub
        AddHandler CTI.CallStateChanged, Handler
        ' Makes the number 299 answer busy; it is cleared in Finally so other tests are not
        ' affected.
        Environment.SetEnvironmentVariable("TAPISTUB_BUSY", "299")
        Try
            Dim First As String = Offer(CTI, "030555555")
            Answer(CTI, First)
            ' While a call talks, a new number sets up a consultation call; 299 is busy.
            CTI.MakeCall("299", "", "", True)
            ' The busy consultation surfaces as an outgoing call in SubCall_failed, while First
            ' stays HELD.
            WaitFor(Function() Failed IsNot Nothing, "failed sub-call")
            Assert.False(Failed.Incoming)
            Assert.Equal(I_CTI.CallStates.HELD, State(CTI, First))
            For Each C As I_Call In CTI.Calls
                CTI.ReleaseCall(C.CallId)
            Next
            WaitFor(Function() CTI.Calls.Count = 0, "dropped calls")
        Finally
            RemoveHandler CTI.CallStateChanged, Handler
            Environment.SetEnvironmentVariable("TAPISTUB_BUSY", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub AgentLogsOnGoesNotReadyWithACauseAndReadyAgain()
        Dim CTI As I_CTI = Line()
        ' Constructing the agent sets it as the line's AgentStatusHandler, which the next assert
        ' checks.
        Dim Agent As New T_Agent_RALLAREX4400(_Line)
        Assert.Same(Agent, CTI.AgentStatusHandler)
        Dim Status As I_AgentStatus = CTI.AgentStatusHandler

        ' LoggIn returns Nothing on success; the wait then expects AFFECTED, the ready state.
        Assert.Null(Status.LoggIn("4711", "secret", "10", "", False, False))
        WaitFor(Function() Status.LineStatus = I_AgentStatus.LineStates.AFFECTED, "ready after log-on")

        ' A WithdrawCause moves the line to WITHDRAWED; passing Nothing below moves it back to
        ' AFFECTED.
        Status.Activate_Withdraw(0, New WithdrawCause With {.ID = 3, .Text = "Pause"})
        WaitFor(Function() Status.LineStatus = I_AgentStatus.LineStates.WITHDRAWED, "not ready")

        Status.Activate_Withdraw(0, Nothing)
        WaitFor(Function() Status.LineStatus = I_AgentStatus.LineStates.AFFECTED, "ready again")

        Status.LoggOut("-1", "-1")
        WaitFor(Function() Status.LineStatus = I_AgentStatus.LineStates.LOGGED_OUT, "logged out")
        ' The replies to the last status queries arrive before the handler is detached (the
        ' strip of the other tests ignores a line whose agent is logged out).
        Threading.Thread.Sleep(1000)
        ' Detached so the shared line has no agent for the tests that follow.
        CTI.AgentStatusHandler = Nothing
    End Sub
End Class
