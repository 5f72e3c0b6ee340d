Imports System.Reflection
Imports TS_AgentPanel
Imports TS_CC_ADM

''' <summary>What the server starts, each pushed by the stand-in (its console) or asked of it by the panel.</summary>
Partial Public Class PanelTests

    Private ReadOnly Property Main As FormMain
        Get
            ' Fetched on every access, so tests always use the form the tray currently holds as
            ' its default main form.
            Return Form_Main_AgentPanel.DefaultFormMain
        End Get
    End Property

    ''' <summary>A line typed on the stand-in's console: it pushes a message to the panel.</summary>
    Private Sub Push(ByVal Line As String)
        ' Writes to the server process's standard input, which it reads as console commands.
        F.Server.StandardInput.WriteLine(Line)
        ' Flushing sends the line at once; otherwise it could sit in the buffer while the test
        ' waits for its effect.
        F.Server.StandardInput.Flush()
    End Sub

    Private Function Until(ByVal Condition As Func(Of Boolean)) As Boolean
        ' Each poll evaluates Condition on the UI thread through OnUI, so conditions may read
        ' controls and UI-owned state safely between polls.
        Return PanelFixture.WaitFor(Function() F.OnUI(Condition))
    End Function

    ''' <summary>Answers the (modal) window Find returns once it is open, as the agent would.</summary>
    Private Sub AnswerWhenOpen(ByVal Find As Func(Of Form), ByVal Answer As Action(Of Form))
        F.OnUI(Function()
                   ' The timer is created on the UI thread, so its Tick runs there too, including
                   ' inside a modal dialog's own message loop.
                   Dim T As New Timer With {.Interval = 200}
                   AddHandler T.Tick, Sub()
                                          Dim W = Find()
                                          ' The window is not open yet, so the timer keeps polling
                                          ' every 200 ms.
                                          If W Is Nothing Then Return
                                          ' Stopping before Answer means a later tick cannot
                                          ' answer the same window a second time while Answer
                                          ' runs.
                                          T.Stop()
                                          Answer(W)
                                      End Sub
                   T.Start()
                   Return True
               End Function)
    End Sub

    ''' <summary>Sends a presence change and waits for the server's answer, so messages sent before it are handled.</summary>
    Private Sub RoundTrip(ByVal State As String)
        F.OnUI(Function()
                   F.App.RTS_Client.SetPresence(State)
                   Return True
               End Function)
        ' The server handles messages in order, so once the new state has come back, everything
        ' sent before it has been handled too.
        Assert.True(Until(Function() F.App.RTS_Client.PresenceInfo.State = State))
    End Sub

    <Fact>
    Public Sub SearchResult_TheAgentWindowsOwnSearchShowsThere_OtherContactSearchesInTheSearchWindow_OtherTypesAreLeftAlone()
        F.OnUI(Function()
                   Main.TS_FlowPanelContacts.Controls.Clear()
                   ' Puts a search term into the make-call box and starts the key-click timer,
                   ' which fires the agent window's own search as if the agent had typed it.
                   Main.ToolStripButtonMakeCallPhoneNumber.Text = "Beispiel"
                   Main.Timer_KeyClick.Start()
                   Return True
               End Function)
        ' The agent window's own search yields one contact.
        Assert.True(Until(Function() Main.TS_FlowPanelContacts.Controls.Count = 1))
        For Each T In {"Phone", "SuggestNumbers", "FaxComplExt", "HistoryResult"}
            ' Sends searches of other types than a contact search. Their results must neither open
            ' the search window nor touch the agent window.
            TCP_Agent_Sender.Send("SEARCH Muster;" & T)
        Next
        ' The round trip makes sure those results have been handled before the search window is
        ' checked for Nothing.
        RoundTrip("Away")
        Assert.Null(F.App.SF)

        ' A contact search's result the agent window did not ask for opens the search window; a
        ' contact with a watched queue's number shows that queue.
        Push("search i")
        ' A contact-search result the agent window did not ask for opens the search window.
        Assert.True(Until(Function() F.App.SF IsNot Nothing AndAlso F.App.SF.Visible))
        ' Maps each listed contact's name to its queue monitor's queue name, or to an empty string
        ' when it has none.
        Dim Listed = F.OnUI(Function() F.App.SF.TS_FlowPanel1.Controls.OfType(Of WF.Server.RTS.ContactDetail_Control).ToDictionary(Function(c) c.Contact.Name, Function(c) If(c.QueueMonitor Is Nothing, "", c.QueueMonitor.Queue.Name)))
        Assert.Equal({"Erika Muster", "Hans Beispiel", "Service-Hotline"}, Listed.Keys)
        Assert.Equal({"", "", "Service"}, Listed.Values)
        ' The agent window still shows only its own result, and it stays on the contacts tab.
        Dim Shown = F.OnUI(Function() Main.TS_FlowPanelContacts.Controls.OfType(Of WF.Server.RTS.ContactDetail_Control).Select(Function(c) c.Contact.Name).ToList)
        Assert.Equal({"Hans Beispiel"}, Shown)
        Assert.True(F.OnUI(Function() Main.TabControlMain.SelectedTab Is Main.TabPageContacts))
    End Sub

    <Fact>
    Public Sub Chat_FromTheServerOpensTheConversationWithAllItsMessages_TrayBlinksUntilItIsSeen()
        Dim Tray = Form_Main_AgentPanel.SharedInstance
        ' ShowWarning is a private field of the tray form, read by reflection on every call so
        ' each poll sees its current value.
        Dim Blinking = Function() CBool(GetType(Form_Main_AgentPanel).GetField("ShowWarning", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Tray))
        Push("chat Bob Hallo Agent")
        ' The conversation is keyed by "chat" plus the sender's name.
        Assert.True(Until(Function() F.App.RTS_Client.ConversationManager.AllConversations.ContainsKey("chatBob")))
        Dim C = F.OnUI(Function() F.App.RTS_Client.ConversationManager.AllConversations("chatBob"))
        Assert.True(Until(Function() C.Conversation_Form IsNot Nothing AndAlso C.Conversation_Form.Visible))
        Push("chat Bob Noch da?")
        ' The second message goes into the same conversation's text box, after the first.
        Assert.True(Until(Function() C.Conversation_Form.Controls.OfType(Of TextBox).First.Text.Contains("Bob: Noch da?")))
        Assert.Contains("Bob: Hallo Agent", F.OnUI(Function() C.Conversation_Form.Controls.OfType(Of TextBox).First.Text))
        Assert.True(Until(Blinking))
        ' The tray icon alternates between two plain colours.
        Dim Colours As New HashSet(Of Integer)
        ' Each poll samples the icon's pixel at (8, 8). HashSet.Add returns False for a colour
        ' already seen, so the condition is met only on the poll that adds the second distinct
        ' colour.
        Assert.True(Until(Function() Colours.Add(Tray.NotifyIconMain.Icon.ToBitmap.GetPixel(8, 8).ToArgb) AndAlso Colours.Count = 2))
        ' The agent brings the chat window forward (as the window manager reports it).
        F.OnUI(Function()
                   ' OnActivated is protected, so it is invoked by reflection to raise Activated
                   ' as a window activation would.
                   GetType(Form).GetMethod("OnActivated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(C.Conversation_Form, {EventArgs.Empty})
                   Return True
               End Function)
        ' Activation marks the conversation as seen and stops the blinking.
        Assert.True(Until(Function() C.Seen AndAlso Not Blinking()))
    End Sub

    <Fact>
    Public Sub Journal_ServerClickShowJournalShowsTheUnreadEntries_ShowShowsTheContacts()
        F.OnUI(Function()
                   ' Starts the unread-journal check, whose result is the one entry the server
                   ' holds.
                   F.App.RTS_Client.CheckUnreadJournalItmesIn(0)
                   Return True
               End Function)
        Assert.True(Until(Function() F.App.RTS_Client.UnreadJournalItmes.Count = 1))
        F.OnUI(Function()
                   ' Hiding the main window first lets the next step prove that "click
                   ' ShowJournal" brings it back.
                   Main.Hide()
                   Return True
               End Function)
        Push("click ShowJournal")
        Assert.True(Until(Function() Main.Visible AndAlso Main.TabControlMain.SelectedTab Is Main.TabPageJournal))
        ' The journal list shows each unread entry as its text.
        Assert.Equal("Rückruf Muster GmbH verpasst", F.OnUI(Function() Main.ListBoxJournal.Items(0).ToString))
        Push("click Show")
        ' "click Show" switches the agent window to the contacts tab.
        Assert.True(Until(Function() Main.TabControlMain.SelectedTab Is Main.TabPageContacts))
    End Sub

    <Fact>
    Public Sub MediaContact_AutoAcceptedOrAcceptedByTheAgent_ShowsInTheAgentWindow()
        Push("automedia kunde@example.org Bestellung 4711")
        ' An auto-accepted media contact shows without any question and selects the media tab.
        Assert.True(Until(Function() Main.TextBoxMedia.Text.Contains("Bestellung 4711") AndAlso Main.TabControlMain.SelectedTab Is Main.TabPageMedia))

        Dim Asked As String = Nothing
        ' The question box is found by its caption, and setting DialogResult closes it as a Yes
        ' answer.
        AnswerWhenOpen(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Text = "Kontakt annehmen?"),
                       Sub(Box)
                           Asked = Box.Text
                           Box.DialogResult = DialogResult.Yes
                       End Sub)
        Push("media info@example.org Anfrage Katalog")
        Assert.True(Until(Function() Main.TextBoxMedia.Text.Contains("Anfrage Katalog")))
        ' A non-null Asked proves the question box was shown before this contact was accepted.
        Assert.NotNull(Asked)
    End Sub

    <Fact>
    Public Sub CallBacks_DueOnesOpenTheWarning_NoneLeftCloseIt()
        ' Returns the visible callback warning popup, or Nothing when none shows.
        Dim Popup = Function() Application.OpenForms.OfType(Of WF.Server.CallBack.CallBackWarningPopUp).FirstOrDefault(Function(x) x.Visible)
        F.OnUI(Function()
                   F.App.RTS_Client.UnreadJournalItmes.Clear()
                   Return True
               End Function)
        Push("callbacks clear")
        ' Starting from a cleared callback list means the popup seen next is opened by this test's
        ' push.
        Assert.True(Until(Function() Popup() Is Nothing))
        Push("callbacks")
        Assert.True(Until(Function() Popup() IsNot Nothing))
        Dim Items = F.OnUI(Function() Popup().Controls.OfType(Of ListBox).First.Items.Cast(Of Object).Select(Function(x) x.ToString).ToList)
        ' Exactly one due callback is listed.
        Assert.Single(Items)
        Assert.Contains("Erika Muster", Items(0))
        Push("callbacks clear")
        ' Once no callbacks are left, the popup closes by itself.
        Assert.True(Until(Function() Popup() Is Nothing))
    End Sub

    <Fact>
    Public Sub Presence_ChangedAtTheServerSetsTheTrayIcon()
        RoundTrip("Busy")
        Assert.Contains("Busy", F.OnUI(Function() Form_Main_AgentPanel.SharedInstance.NotifyIconMain.Text))
        RoundTrip("Available")
        Assert.Contains("Available", F.OnUI(Function() Form_Main_AgentPanel.SharedInstance.NotifyIconMain.Text))
    End Sub

    <Fact>
    Public Sub BeforeLogOn_AfterTwoFailuresWhileHidden_NoAutomaticLogOn()
        Dim RTS = F.App.RTS_Client
        Dim Reconnect = Sub()
                            F.OnUI(Function()
                                       ' Drops the TCP connection and waits until it is reported
                                       ' closed before reconnecting.
                                       TCP_Agent_Sender.TCP.Client.Disconnect()
                                       Return True
                                   End Function)
                            Assert.True(Until(Function() Not TCP_Agent_Sender.TCP.Client.IsConnected))
                            F.OnUI(Function()
                                       ' Reconnects to the fixture's port, which gives the panel a
                                       ' fresh chance to log on automatically.
                                       TCP_Agent_Sender.TCP.Client.ConnectTCPClient("127.0.0.1", PanelFixture.Port, 10000, 20000, True)
                                       Return True
                                   End Function)
                        End Sub
        ' LogInFailed is a private counter of the application object, read by reflection.
        Dim Failed = Function() CInt(GetType(TS_AgentPanel.My.MyApplication).GetField("LogInFailed", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F.App))
        F.OnUI(Function()
                   RTS.Password = "wrong"
                   RTS.LogOn()
                   ' Two log-ons with the wrong password raise the failure counter to 2.
                   Return RTS.LogOn()
               End Function)
        Assert.True(Until(Function() Failed() = 2))
        F.OnUI(Function()
                   RTS.Password = "secret"
                   ' The right password is set back, but the hidden window is what must stop the
                   ' next log-on.
                   Main.Hide()
                   Return True
               End Function)
        Reconnect()
        Assert.True(Until(Function() TCP_Agent_Sender.TCP.Client.IsConnected))
        ' A missing log-on cannot be polled for, so the test waits a fixed time in which one would
        ' have happened and then checks that none did.
        Threading.Thread.Sleep(1500)
        Assert.False(F.OnUI(Function() RTS.Connected))

        F.OnUI(Function()
                   ' With the window shown and restored, the same reconnect now logs on
                   ' automatically.
                   Main.Show()
                   Main.WindowState = FormWindowState.Normal
                   Return True
               End Function)
        Reconnect()
        ' A successful log-on resets the failure counter to 0.
        Assert.True(Until(Function() RTS.Connected AndAlso Failed() = 0))
        ' After log-on, Label1 shows the agent's name.
        Assert.Contains("Agent Eins", F.OnUI(Function() Main.Label1.Text))
    End Sub

    <Fact>
    Public Sub ServerSettingsClick_OpensTheSettingsDialogOnTheNamedPage_UMSPickUpReachesThePanel()
        Dim Opened As Boolean
        AnswerWhenOpen(Function() Application.OpenForms.OfType(Of FormSettings).FirstOrDefault,
                       Sub(FS)
                           ' Opened is set only when the dialog is visible with the About page
                           ' selected in its tree. Cancel then closes the modal dialog.
                           Opened = FS.Visible AndAlso TypeOf CType(FS, FormSettings).UserSettings_TS_TreePropertyControl.TS_TreeView1.SelectedNode.Tag Is myAppSettings.About
                           FS.DialogResult = DialogResult.Cancel
                       End Sub)
        Push("settings About")
        ' Opened is a local that is written on the UI thread, so it is polled directly rather than
        ' through Until.
        Assert.True(PanelFixture.WaitFor(Function() Opened))

        Dim Command As WF.Server.UMS.UMSCall_PickUp = Nothing
        Dim H As WF.Server.RTS.RTS_Client.Received_UMSCommandEventHandler = Sub(s, e) Command = CType(e.UMSCommand, WF.Server.UMS.UMSCall_PickUp)
        AddHandler F.App.RTS_Client.Received_UMSCommand, H
        Push("ums PickUpError 42")
        Assert.True(PanelFixture.WaitFor(Function() Command IsNot Nothing))
        ' The handler is removed again so it does not stay attached to the client shared with
        ' other tests.
        RemoveHandler F.App.RTS_Client.Received_UMSCommand, H
        Assert.Equal(WF.Server.UMS.UMSCall_PickUp.PickUpCommands.PickUpError, Command.Command)
        ' The push's arguments come back as the command PickUpError and the call id "42".
        Assert.Equal("42", Command.CallID)
    End Sub

    <Fact>
    Public Sub UserSetting_ChangedInThePanel_IsSavedAtTheServer_AndComesBackAtTheNextLogOn()
        Dim Tray = Form_Main_AgentPanel.SharedInstance
        Dim Wanted = True
        Dim Click = Function()
                        ' Aligning the menu check mark with the window's current TopMost before
                        ' clicking makes the click start from the window's real state.
                        Tray.ImmerImVordergundToolStripMenuItem.Checked = Main.TopMost
                        Tray.ImmerImVordergundToolStripMenuItem.PerformClick()
                        Return True
                    End Function
        F.OnUI(Function()
                   Main.TopMost = False
                   ' Starting from False, the click makes the window topmost, which is what Wanted
                   ' holds.
                   Return Click()
               End Function)
        ' Modified turning false shows that the change has been saved at the server.
        Assert.True(Until(Function() Not F.App.RTS_Client.RTS_Client_Config.UserSetting.Modified))
        F.OnUI(Function()
                   F.App.RTS_Client.RTS_Client_Config.UserSetting.MainFormSettings.TopMost = Not Wanted
                   Main.TopMost = Not Wanted
                   ' Overwrites both the local setting and the window with the opposite value,
                   ' then logs on again, so only the server's saved copy can bring the wanted
                   ' value back.
                   Return F.App.RTS_Client.LogOn()
               End Function)
        Assert.True(Until(Function() F.App.RTS_Client.RTS_Client_Config.UserSetting.MainFormSettings.TopMost = Wanted))
        Assert.True(Until(Function() Main.TopMost = Wanted))
        ' Clicking again turns topmost off and saves it, leaving the window as the other tests
        ' expect.
        F.OnUI(Click)
        Assert.True(Until(Function() Not F.App.RTS_Client.RTS_Client_Config.UserSetting.Modified AndAlso Not Main.TopMost))
    End Sub
End Class
