Imports System.Runtime.InteropServices
Imports TS_AgentPanel
Imports TS_CC_ADM

''' <summary>What a call or a hotkey starts, on 011's TAPI line over the TAPI stand-in (stubs/TAPI).</summary>
Partial Public Class PanelTests

    ''' <summary>The stand-in's hook: a caller rings the agent's line.</summary>
    <DllImport("libtapi32.so")>
    Private Shared Function tapistub_offer(ByVal Caller As String, ByVal Called As String) As Integer
    End Function

    ''' <summary>The stand-in's hook: the remote party hangs up.</summary>
    <DllImport("libtapi32.so")>
    Private Shared Function tapistub_hangup(ByVal hCall As Integer) As Integer
    End Function

    ''' <summary>The agent clicks the number of a contact shown in a window.</summary>
    Private Shared Sub ClickNumber(ByVal C As WF.Server.RTS.ContactDetail_Control)
        ' The phone number is taken to be the first LinkLabel in the contact control, and the
        ' click goes to that label's first link.
        Dim L = C.Controls.OfType(Of LinkLabel).First
        ' OnLinkClicked is protected, so it is invoked by reflection with the label's first link.
        ' That raises LinkClicked as a real click would, with no mouse input and no need for the
        ' window to be on screen.
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(L, {New LinkLabelLinkClickedEventArgs(L.Links(0))})
    End Sub

    ''' <summary>
    ''' The property reads TK_Handler.CTI on every access, so each poll sees the current object. It
    ''' can be Nothing until the line is set up, which is why each test first waits for it to be
    ''' non-null with an open line.
    ''' </summary>
    Private ReadOnly Property CTI As SyteTra.TK.I_CTI
        Get
            Return TK.TK_Handler.CTI
        End Get
    End Property

    Private Function CallInfoText() As String
        ' Only a visible call info form counts; hidden ones left over from earlier calls are
        ' ignored.
        Dim P = Application.OpenForms.OfType(Of WF.Server.CTI.Form_CallInfo).FirstOrDefault(Function(x) x.Visible)
        ' Returns the caption plus the text of the form's first child control, or an empty string
        ' when no call info shows, so the StartsWith and Contains checks in polls never meet
        ' Nothing.
        Return If(P Is Nothing, "", P.Text & " " & P.Controls(0).Text)
    End Function

    Private Sub PressHotKey1(ByVal Number As String, ByVal Handled As Boolean)
        F.OnUI(Function()
                   ' Calls the tray form's private hotkey handler on the UI thread with hotkey 1.
                   ' Number travels in Info, and the make-call test shows it ending up in the
                   ' make-call dialog's text box.
                   CallPrivate(Form_Main_AgentPanel.SharedInstance, "HOTKeyHandler_KeyPressed", Me, New SyteTra.HotKeys.KeyPressedEvenArgs(1) With {.Info = Number, .Handled = Handled})
                   Return True
               End Function)
    End Sub

    Private Sub HangUp()
        F.OnUI(Function()
                   ' Hangs up through the agent window's toolbar button, as the agent would.
                   Main.ToolStripButton_HangUp.PerformClick()
                   Return True
               End Function)
        ' Waiting until no active call is left means the next test starts on a free line.
        Assert.True(Until(Function() CTI.ActiveCall Is Nothing))
    End Sub

    <Fact>
    Public Sub IncomingCall_PopsUpTheCallInfo_HotKey1AnswersIt()
        ' The offer needs an open line to ring, so the test waits for the CTI object and the open
        ' line first.
        Assert.True(Until(Function() CTI IsNot Nothing AndAlso CTI.IsLineOpen))
        F.OnUI(Function()
                   Return tapistub_offer("0301234567", "")
               End Function)
        Assert.True(Until(Function() CallInfoText.StartsWith("Anruf von")))
        ' The local number 0301234567 is shown as +49301234567, with the leading zero replaced by
        ' the country code.
        Assert.Contains("Anruf von +49301234567", F.OnUI(AddressOf CallInfoText))
        ' Waiting for OFFERING makes sure the hotkey press meets a ringing call rather than one
        ' still being set up.
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing AndAlso CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.OFFERING))
        ' With a ringing call and no number, hotkey 1 answers it, as the TALKING state that
        ' follows shows.
        PressHotKey1("", False)
        Assert.True(Until(Function() CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.TALKING))
        HangUp()
    End Sub

    <Fact>
    Public Sub MakeCall_ANumberClickedInTheAgentWindowDialsThroughItsToolbar_InTheSearchWindowThroughTheLine_HotKey1OpensTheMakeCallForm()
        Assert.True(Until(Function() CTI IsNot Nothing AndAlso CTI.IsLineOpen))
        F.OnUI(Function()
                   Dim C As New WF.Server.RTS.ContactDetail_Control With {.Contact = New WF.Server.Contact.Contact With {.Name = "Hans Beispiel", .Telephone = "0897654321"}}
                   Main.TS_FlowPanelContacts.Controls.Add(C)
                   ClickNumber(C)
                   Return True
               End Function)
        ' A click in the agent window writes the dialling text into Label1 before OnUI returns, so
        ' it is checked without polling.
        Assert.Equal("Wähle 0897654321", F.OnUI(Function() Main.Label1.Text))
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing))
        ' The check uses the number without its leading zero, so it holds whatever prefix the
        ' caption adds.
        Assert.True(Until(Function() CallInfoText.StartsWith("Anruf an") AndAlso CallInfoText.Contains("897654321")))
        HangUp()

        Dim SR As FormSearchResult = Nothing
        F.OnUI(Function()
                   ' Clearing Label1 here lets the later check prove that dialling from the search
                   ' window does not write to it.
                   Main.Label1.Text = ""
                   SR = New FormSearchResult
                   SR.SetSearchResult(New WF.Server.Contact.SearchResult With {.Contacts = New List(Of WF.Server.Contact.Contact) From {New WF.Server.Contact.Contact With {.Name = "Erika Muster", .Telephone = "0301234567"}}})
                   ' SetSearchResult fills TS_FlowPanel1 with one contact control per contact, so
                   ' First is the single contact given.
                   ClickNumber(SR.TS_FlowPanel1.Controls.OfType(Of WF.Server.RTS.ContactDetail_Control).First)
                   Return True
               End Function)
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing))
        Assert.True(Until(Function() CallInfoText.StartsWith("Anruf an") AndAlso CallInfoText.Contains("301234567")))
        ' The search window dials through the line directly rather than through the agent window's
        ' toolbar, so Label1 stays empty.
        Assert.Equal("", F.OnUI(Function() Main.Label1.Text))
        HangUp()
        F.OnUI(Function()
                   ' The form was created on the UI thread, so it is also disposed there.
                   SR.Dispose()
                   Return True
               End Function)

        Dim Asked As String = Nothing
        ' The answer is registered before the hotkey because the make-call dialog is modal.
        ' PressHotKey1's OnUI call does not return until the dialog closes, and the timer answers
        ' it from inside the dialog's message loop.
        AnswerWhenOpen(Function() Application.OpenForms.OfType(Of Form_MakeCall).FirstOrDefault,
                       Sub(Dlg)
                           Asked = Dlg.Controls.OfType(Of TextBox).First.Text
                           Dlg.AcceptButton.PerformClick()
                       End Sub)
        ' With no call active, hotkey 1 with a number opens the make-call form instead of
        ' answering.
        PressHotKey1("200", False)
        ' Asked is set inside the modal loop before OnUI returns, so it can be checked straight
        ' away.
        Assert.Equal("200", Asked)
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing))
        HangUp()
    End Sub

    <Fact>
    Public Sub CallEnded_ByTheCaller_TheUnreadJournalIsChecked()
        Assert.True(Until(Function() CTI IsNot Nothing AndAlso CTI.IsLineOpen))
        F.OnUI(Function()
                   ' Clearing the list first makes the later count of exactly 1 come from this
                   ' call's end.
                   F.App.RTS_Client.UnreadJournalItmes.Clear()
                   Return True
               End Function)
        ' The call id returned by the offer is kept so the remote hang-up can name this call.
        Dim Id = F.OnUI(Function() tapistub_offer("0301234567", ""))
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing AndAlso CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.OFFERING))
        F.OnUI(Function()
                   ' Takes the call through the CTI interface directly, not through the hotkey or
                   ' the UI.
                   CTI.TakeCall(CTI.ActiveCall.CallId)
                   Return True
               End Function)
        Assert.True(Until(Function() CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.TALKING))
        F.OnUI(Function() tapistub_hangup(Id))
        ' DISCONNECTED comes from the remote hang-up; the agent's side is still open at this
        ' point.
        Assert.True(Until(Function() CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.DISCONNECTED))
        ' The remote side ending the call triggers the unread-journal check, which finds one
        ' entry.
        Assert.True(Until(Function() F.App.RTS_Client.UnreadJournalItmes.Count = 1))
        ' The agent still has to hang up to clear the disconnected call, so the line is free for
        ' the next test.
        HangUp()
    End Sub
End Class
