Imports SyteTra
Imports TS_CC_ADM

''' <summary>
''' The agent's window: number box with call and hang-up buttons, the contacts found, the journal
''' and media contacts, and a status line (Label1). Closing it only hides it; the tray form ends
''' the program.
''' </summary>
Public Class FormMain

    ''' <summary>The view configuration the server sent; the monitor and full screen use it.</summary>
    Public MainConfig As TS_CC_ADM.WF.Settings.Konfig

    ''' <summary>Applies the configuration after log-on or a change of it.</summary>
    Public Sub INVOKE_Initializer()
        Dim RTS = TCP_Agent_Sender.TCP.RTS
        If RTS.RTS_Client_Config Is Nothing Then Exit Sub
        With RTS.RTS_Client_Config
            MainConfig = .Config
            If Not String.IsNullOrEmpty(.AppCaption) Then Me.Text = .AppCaption
            Me.TopMost = .UserSetting.MainFormSettings.TopMost
            Label1.Text = "Angemeldet: " & .User.Name & " (" & .User.AgentID & ")"
        End With
    End Sub

    ''' <summary>True while a search typed in the number box waits for its result.</summary>
    Private SearchPending As Boolean

    ''' <summary>
    ''' Lists the contacts found for the search typed in the number box (True); a result this window
    ''' did not ask for is left to FormSearchResult (False).
    ''' </summary>
    Public Function ShowSearchResult(ByVal SearchResult As TS_CC_ADM.WF.Server.Contact.SearchResult) As Boolean
        If Not SearchPending Then Return False
        SearchPending = False
        TS_FlowPanelContacts.Controls.Clear()
        For Each Contact In SearchResult.Contacts
            TS_FlowPanelContacts.Controls.Add(New TS_CC_ADM.WF.Server.RTS.ContactDetail_Control With {.Contact = Contact})
        Next
        TabControlMain.SelectedTab = TabPageContacts
        Label1.Text = SearchResult.Contacts.Count & " Kontakt(e) gefunden"
        Return True
    End Function

    Public Function ShowMediaContact(ByVal MediaContact As TS_CC_ADM.WF.Server.Media.MediaContact) As Boolean
        TextBoxMedia.Text = MediaContact.ToString
        TabControlMain.SelectedTab = TabPageMedia
        Return True
    End Function

    ''' <summary>Shows the journal (ShowJournal) or the contacts page.</summary>
    Public Sub ShowJounal(ByVal ShowJournal As Boolean)
        If ShowJournal Then
            ListBoxJournal.Items.Clear()
            For Each Item In TCP_Agent_Sender.TCP.RTS.UnreadJournalItmes
                ListBoxJournal.Items.Add(Item)
            Next
            TabControlMain.SelectedTab = TabPageJournal
        Else
            TabControlMain.SelectedTab = TabPageContacts
        End If
    End Sub

    ''' <summary>
    ''' Closing by the agent hides the window. When the program ends, a call still going on asks
    ''' first; No cancels the end.
    ''' </summary>
    Public Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        ElseIf TS_CC_ADM.TK.TK_Handler.CTI IsNot Nothing AndAlso TS_CC_ADM.TK.TK_Handler.CTI.ActiveCall IsNot Nothing Then
            e.Cancel = MessageBox.Show("Es besteht noch ein Gespräch. Trotzdem beenden?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes
        End If
    End Sub

    Private Sub ToolStripButton_MakeCall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButton_MakeCall.Click
        Dim Number = ToolStripButtonMakeCallPhoneNumber.Text.Trim
        If Number = "" Then Exit Sub
        If TS_CC_ADM.TK.TK_Handler.CTI IsNot Nothing AndAlso TS_CC_ADM.TK.TK_Handler.CTI.IsLineOpen Then
            TS_CC_ADM.TK.TK_Handler.CTI.MakeCall(Number, "", "", False, False, "")
            Label1.Text = "Wähle " & Number
            If Not ToolStripButtonMakeCallPhoneNumber.Items.Contains(Number) Then ToolStripButtonMakeCallPhoneNumber.Items.Insert(0, Number)
        Else
            Label1.Text = "Keine Telefonleitung offen"
        End If
    End Sub

    Private Sub ToolStripButton_HangUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButton_HangUp.Click
        If TS_CC_ADM.TK.TK_Handler.CTI IsNot Nothing AndAlso TS_CC_ADM.TK.TK_Handler.CTI.ActiveCall IsNot Nothing Then
            TS_CC_ADM.TK.TK_Handler.CTI.ReleaseCall(TS_CC_ADM.TK.TK_Handler.CTI.ActiveCall.CallId)
        End If
    End Sub

    ''' <summary>Typing in the number box searches the server's contacts once the agent pauses.</summary>
    Private Sub ToolStripButtonMakeCallPhoneNumber_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonMakeCallPhoneNumber.TextChanged
        Timer_KeyClick.Stop()
        If ToolStripButtonMakeCallPhoneNumber.Focused Then Timer_KeyClick.Start()
    End Sub

    Private Sub ToolStripButtonMakeCallPhoneNumber_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ToolStripButtonMakeCallPhoneNumber.KeyDown
        If e.KeyCode = Keys.Enter Then
            Timer_KeyClick.Stop()
            ToolStripButton_MakeCall.PerformClick()
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub Timer_KeyClick_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer_KeyClick.Tick
        Timer_KeyClick.Stop()
        Dim Text = ToolStripButtonMakeCallPhoneNumber.Text.Trim
        If Text.Length >= 2 Then SearchPending = TCP_Agent_Sender.Send("SEARCH " & Text.Replace(";", " "))
    End Sub
End Class
