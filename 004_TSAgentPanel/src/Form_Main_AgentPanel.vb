' Runs a mostly hidden host window that owns the tray icon and its context menu, connects to the
' server at load according to the configured logon type, and lazily creates the FormMain window,
' which it shows, hides and initialises. Calls from other threads reach it through public methods
' that BeginInvoke a matching INVOKE_ method, and these calls are dropped until the window handle
' exists. A blink timer flashes icons for unseen conversations, periodically saves modified user
' settings and shows a media contact parked by ShowMediaContact. INVOKE_Initializer binds the
' telephony line, starts hotkeys and builds views from the client configuration, so most of its
' work needs RTS_Client_Config to be set. Closing this window sets the shared ShutDown flag that
' SetIcons checks.
Imports SyteTra
Imports TS_CC_ADM
Imports TS_CC_ADM.WF
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class Form_Main_AgentPanel
    ''' <summary>
    ''' Set to True in FormClosing and never cleared here; SetIcons checks it so that a later
    ''' presence update cannot make the tray icon visible again.
    ''' </summary>
    Public Shared ShutDown As Boolean

    ''' <summary>
    ''' Backing field of SharedInstance; set either by the lazy getter or by Load when the startup
    ''' instance is the first one.
    ''' </summary>
    Private Shared _Default As Form_Main_AgentPanel
    ''' <summary>
    ''' Backing field of DefaultFormMain; created on first access and never reset here.
    ''' </summary>
    Private Shared _DefaultMain As FormMain
    ''' <summary>
    ''' Media contact parked by ShowMediaContact until Timer_Blink_Tick shows it;
    ''' INVOKE_ShowMediaContact clears it.
    ''' </summary>
    Private _ShowMediaContact As Server.Media.MediaContact

    ''' <summary>
    ''' Makes the OnStartApplication user event fire at most once per instance, even if Initialize
    ''' is called again.
    ''' </summary>
    Private OnStatApplicationEventExecuteted As Boolean = False
    ''' <summary>
    ''' Delegate types used with BeginInvoke to move calls onto this form's UI thread;
    ''' DELEAGTE_Initialize also serves SetPresence.
    ''' </summary>
    Public Delegate Sub DELEGATE_ShowMediaContact(ByVal MediaContact As Server.Media.MediaContact)
    Public Delegate Sub DELEAGTE_Initialize()
    Public Delegate Sub DELEGATE_ShowAcceptMediaContact(ByVal MediaContact As Server.Media.MediaContact)
    Public Delegate Sub DELEGATE_CBWarningLevelReachedEventHandler(ByVal sender As Object, ByVal e As Server.CallBack.CBWarningLevelReachedEventArgs)
    ''' <summary>
    ''' Time of the last call-back warning popup; starting at MinValue makes the interval rule pass
    ''' on the first event whenever PopUpIntervall is positive.
    ''' </summary>
    Private lastWarningPopup As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Warning count shown by the last popup, compared with the next event to detect a change.
    ''' </summary>
    Private _LastWarningCount As Integer

    ''' <summary>
    ''' True between the tray's BalloonTipShown and BalloonTipClosed events.
    ''' </summary>
    Private ToolTipIsShown As Boolean

    Public Shared Property SharedInstance() As Form_Main_AgentPanel
        Get
            ' The getter does more than return the instance: when none exists it creates one and
            ' shows it, which creates the handle that the BeginInvoke-based methods need.
            If _Default Is Nothing Then
                _Default = New Form_Main_AgentPanel
                _Default.Show()
            End If
            Return _Default
        End Get
        Set(ByVal value As Form_Main_AgentPanel)
            _Default = value
        End Set
    End Property

    Public Shared ReadOnly Property DefaultFormMain() As FormMain
        Get
            If _DefaultMain Is Nothing Then
                ' Created but not shown; Load and the tray handlers decide when it appears.
                _DefaultMain = New FormMain
            End If
            Return _DefaultMain
        End Get
    End Property

    Public Shared ReadOnly Property MainContextMenu() As ContextMenuStrip
        Get
            ' Goes through SharedInstance, so reading it before any panel exists creates and shows
            ' one.
            Return SharedInstance.MAIN_ContextMenuStrip
        End Get
    End Property

    Private Sub Form_Main_AgentPanel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The application ends with this form: its tray icon goes, and warnings logged from here
            ' on go to the log only, so that neither SetIcons nor 011's Notifier shows an icon again.
            ShutDown = True
            NotifyIconMain.Visible = False
            Logging.LogWriter.DisablePopUpWarnings = True

            ' User settings changed in the UI are sent to the server here as well, in case the
            ' timer's periodic save has not run since the last change.
            If My.Application.RTS_Client.RTS_Client_Config IsNot Nothing Then
                If My.Application.RTS_Client.RTS_Client_Config.UserSetting.Modified Then
                    My.Application.RTS_Client.Send_SaveUserSetting()
                End If
            End If

            ' Lets window messages already queued, including posted BeginInvoke calls, run before
            ' the update step.
            Application.DoEvents()
            Logging.TraceInformation("Form_Main_AgentPanel_FormClosing: " & e.CloseReason.ToString & " --> FormMain close")

            ' Only a close with reason UserClosing starts the shutdown update; closes caused by
            ' Windows shutdown or the task manager skip it.
            If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
                If My.Application.Application_Updater IsNot Nothing Then
                    My.Application.Application_Updater.UpdateAtApplicationShutDown()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form_Main_AgentPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Logging.TraceInformation("Form_Main_AgentPanel_Load")
            ' Tray visibility follows the user setting from the start; SetIcons applies the same
            ' rule later.
            NotifyIconMain.Visible = My.Settings.ShowIcon
            Dim SettingServerIPAdress = DB.Global_Settings._Setting.TS_CCO_Name
            Dim SettingServerPort As Integer = DB.Global_Settings._Setting.TS_CCO_Port
            Logging.TraceInformation("Form_Main_AgentPanel_Load_2")
            ' When the startup form is the first instance, it registers itself as SharedInstance
            ' and lends its tray icon to Notifier, so the getter never creates a second panel.
            If _Default Is Nothing Then
                Notifier.ErrorNotifiery = NotifyIconMain
                SharedInstance = Me
            End If


            ' PointToScreen(0,0) is the screen position of FormMain's client area, and subtracting
            ' the window's Left gives the left frame width. For example, a client at 108 and a
            ' Left of 100 give a horizontal inflate of 8 and a vertical inflate of 0.
            Dim P As Point = DefaultFormMain.PointToScreen(New Point(0, 0))
            FormSettingSaver.ScreenBorderInflate = New Point(P.X - DefaultFormMain.Left, 0)

            Dim CurrentAddressFamilieMode As SyteTra.TCP.TCP_Client.AddressFamilieModes

            ' The same address family mode is passed to every connect call below.
            CurrentAddressFamilieMode = SyteTra.TCP.TCP_Client.AddressFamilieModes.IP6_IP4

            ' LogonType 0 and 3 connect with FormMain created minimised and hidden, and 1, 2, 4
            ' and 5 go through the login dialog; any other value starts no connection.
            Select Case My.Settings.LogonType
                Case 0

                    ' Show followed by Hide creates FormMain's window handle while leaving it
                    ' minimised and off screen.
                    DefaultFormMain.WindowState = FormWindowState.Minimized
                    DefaultFormMain.Show()
                    DefaultFormMain.Hide()
                    TCP_Agent_Sender.TCP.Client.ConnectTCPClient(SettingServerIPAdress, SettingServerPort, 10000, 20000, True, CurrentAddressFamilieMode)

                Case 1, 2, 4, 5
                    ' Automatic logon is switched off on this path; the login dialog supplies the
                    ' credentials instead.
                    TCP_Agent_Sender.TCP.RTS.AutoLogOn = False

                    TCP_Agent_Sender.TCP.Client.ConnectTCPClient(SettingServerIPAdress, SettingServerPort, 10000, 20000, True, CurrentAddressFamilieMode)
                    Dim UserName As String = ""
                    ' Types 1 and 4 prefill the Windows user name and 2 and 5 leave it empty;
                    ' types 4 and 5 set Show_PW.
                    If My.Settings.LogonType = 1 OrElse My.Settings.LogonType = 4 Then
                        UserName = Environment.UserName
                    End If
                    Dim Show_PW As Boolean = (My.Settings.LogonType = 4) OrElse (My.Settings.LogonType = 5)

                    ' On a False result, telephony and the TCP connection are released and the
                    ' panel closes, which runs FormClosing; Return skips the rest of Load.
                    If Form_Login_TCP.Show_Form(TCP_Agent_Sender.TCP.RTS, SettingServerIPAdress, SettingServerPort, UserName, "", "", 1, False, Show_PW, My.Resources.Resources.Splash_TS_AgentPanel) = False Then
                        If TK.TK_Handler.CTI IsNot Nothing Then
                            TK.TK_Handler.CTI.ShutDown()
                        End If
                        If TCP_Agent_Sender.TCP IsNot Nothing Then
                            TCP_Agent_Sender.TCP.Dispose()
                        End If
                        Me.Close()
                        Return
                    End If
                Case 3

                    ' The prefix test ignores case, but the value keeps its case, so "un=Agent7"
                    ' sets UserName to "Agent7". A repeated argument overwrites the earlier one,
                    ' and a missing one leaves the property unchanged.
                    For Each Arguemnt In My.Application.CommandLineArgs
                        If Arguemnt.ToUpper.StartsWith("UN=") Then
                            My.Application.RTS_Client.UserName = Arguemnt.Substring(3)
                        End If
                        If Arguemnt.ToUpper.StartsWith("PW=") Then
                            My.Application.RTS_Client.Password = Arguemnt.Substring(3)
                        End If

                    Next

                    DefaultFormMain.WindowState = FormWindowState.Minimized
                    DefaultFormMain.Show()
                    DefaultFormMain.Hide()

                    TCP_Agent_Sender.TCP.Client.ConnectTCPClient(SettingServerIPAdress, SettingServerPort, 10000, 20000, True, CurrentAddressFamilieMode)
            End Select
        Catch ex As Exception
            ' Load errors are only traced; the form stays loaded even if no connection was
            ' started.
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub Form_Main_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' The panel hides itself right after it is first shown; the user reaches it through
            ' the tray icon and its menu.
            Me.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SetPresence()
        ' Before the handle exists (Created is False), the call is dropped rather than queued;
        ' INVOKE_Initializer calls SetIcons again later.
        If Me.Created Then
            Me.BeginInvoke(New DELEAGTE_Initialize(AddressOf INVOKE_SetPresence))
        End If
    End Sub

    Public Sub ShowMediaContact(ByVal MediaContact As Server.Media.MediaContact)
        ' Only parks the contact, so it can be called from any thread; the next blink-timer tick
        ' on the UI thread displays it unless MediaContact.BlockShow is set. A second call before
        ' that tick replaces the first contact.
        _ShowMediaContact = MediaContact
    End Sub


    Public Sub INVOKE_ShowMediaContact(ByVal MediaContact As Server.Media.MediaContact)
        ' Clears the parked contact only if it is still this one, so a contact parked by another
        ' thread in the meantime is kept for the next tick.
        System.Threading.Interlocked.CompareExchange(_ShowMediaContact, Nothing, MediaContact)
        If DefaultFormMain IsNot Nothing Then
            ' FormMain gets the first chance to show the contact, and is restored and brought to
            ' the front if it takes it while minimised or hidden; otherwise the standalone media
            ' control form shows it.
            If DefaultFormMain.ShowMediaContact(MediaContact) Then
                With DefaultFormMain
                    If .WindowState = FormWindowState.Minimized Or Not .Visible Then
                        .ShowInTaskbar = True
                        .WindowState = FormWindowState.Normal
                        .Show()
                        .Activate()
                        .Focus()
                    End If
                End With
            Else
                Server.Media.Form_MediaControl.ShowMediaContact(MediaContact)
            End If
        Else
            Server.Media.Form_MediaControl.ShowMediaContact(MediaContact)
        End If
    End Sub
    Public Sub ShowAcceptMediaContact(ByVal MediaContact As Server.Media.MediaContact)
        If Me.Created Then
            ' Same marshalling as SetPresence: the call is dropped while the handle is not
            ' created.
            Me.BeginInvoke(New DELEGATE_ShowMediaContact(AddressOf INVOKE_ShowAcceptMediaContact), MediaContact)
        End If
    End Sub


    Public Sub INVOKE_ShowAcceptMediaContact(ByVal MediaContact As Server.Media.MediaContact)
        Server.Media.Form_AcceptMediaContact.ShowMediaContact(MediaContact)
    End Sub

    Public Sub Initialize()

        If Me.Created Then
            Me.BeginInvoke(New DELEAGTE_Initialize(AddressOf INVOKE_Initializer))
        End If
    End Sub
    Public Sub INVOKE_Initializer()
        Try
            ' Steps run in this order: icons, views built from the configuration, FormMain's own
            ' initialisation, hotkeys, then line binding. BlockShow is lifted only afterwards, so
            ' contacts parked earlier wait in _ShowMediaContact until then.
            SetIcons()

            ExecuteCreateViews()
            DefaultFormMain.INVOKE_Initializer()
            StartHotkeys()

            ' Assigning the WithEvents field attaches the NewCall, CallStateChanged and
            ' ActiveLineChanged handlers to the current line.
            CTI_Line = TK.TK_Handler.CTI
            Server.Media.MediaContact.BlockShow = False
            ' The start event and the logon prompt both need the client configuration; without it
            ' both are skipped for this call.
            If TCP_Agent_Sender.TCP.RTS.RTS_Client_Config IsNot Nothing Then
                If Not OnStatApplicationEventExecuteted Then
                    OnStatApplicationEventExecuteted = True
                    TCP_Agent_Sender.TCP.RTS.UserEventManager.ExecuteEvent(TCP_Agent_Sender.TCP.RTS, Server.Events.EventTypes.OnStartApplication, True)
                End If

                ' When AskLogOn is set, a one-off EventItem with action LogOn is built and run
                ' through the user's event manager.
                If TCP_Agent_Sender.TCP.RTS.UserMainFormSettings.AskLogOn Then
                    Dim EItem As New Server.Events.EventItem
                    EItem.ActionType = Server.Events.ActionTypes.LogOn
                    EItem.ExecuteEvent(TCP_Agent_Sender.TCP.RTS, TCP_Agent_Sender.TCP.RTS.UserEventManager, True)
                End If
            End If


        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Public Sub INVOKE_SetPresence()
        Try
            SetIcons()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread from initialisation, presence updates and the blink timer's restore;
    ''' it sets the form icon, caption, tray icon, tooltip and the DefaultIcon field.
    ''' </summary>
    Public Sub SetIcons()
        Dim DefaultIcon As Icon = Nothing
        ' The caption starts from a fixed default, is replaced by the server's AppCaption when
        ' that is non-empty, and always ends with the version text.
        Dim DefaultCaption As String = "CYSAREX-AgentPanel"
        If My.Application.RTS_Client.RTS_Client_Config IsNot Nothing AndAlso Not String.IsNullOrEmpty(My.Application.RTS_Client.RTS_Client_Config.AppCaption) Then
            DefaultCaption = My.Application.RTS_Client.RTS_Client_Config.AppCaption
        End If
        DefaultCaption &= " " + Names.TS_VersionText()


        ' When disconnected, the icon is grey and a suffix is added to the caption; when
        ' connected, the icon is blue.
        If Not My.Application.RTS_Client.Connected Then
            DefaultIcon = My.Resources.TS_AgentPanel_Grey
            DefaultCaption &= " [keine Verbindung zum Server]"
        Else
            DefaultIcon = My.Resources.TS_AgentPanel_Blue
        End If
        If DefaultIcon IsNot Nothing Then
            Me.Icon = DefaultIcon
            Text = DefaultCaption


            ' ShutDown keeps the tray icon hidden once closing has started.
            NotifyIconMain.Visible = My.Settings.ShowIcon AndAlso Not ShutDown
            ' The presence icon and presence tooltip are used only when the client is connected,
            ' presence info exists and the queue monitor watches a Presence queue; every other
            ' case falls back to the connection icon with the caption as tooltip.
            If My.Application.RTS_Client.Connected Then
                If My.Application._RTS_Client.PresenceInfo IsNot Nothing Then
                    If My.Application.RTS_Client.myQueueMonitor IsNot Nothing Then
                        If My.Application.RTS_Client.myQueueMonitor.Queue.QueueType = QueueTypes.Presence Then
                            Dim newIcon = My.Application._RTS_Client.PresenceInfo.Icon
                            If newIcon IsNot Nothing Then
                                NotifyIconMain.Icon = newIcon
                            Else
                                NotifyIconMain.Icon = DefaultIcon
                            End If
                            ' NotifyIcon.Text accepts at most 63 characters on .NET Framework and
                            ' throws when longer, so the text is cut to that length.
                            Dim TipText As String = DefaultCaption & vbNewLine & My.Application._RTS_Client.PresenceInfo.ShowInfo(vbNewLine)
                            ' For example, a 40-character caption plus a 2-character line break
                            ' and 30 characters of presence info give 72 characters, so the last 9
                            ' are dropped.
                            If TipText.Length > 63 Then TipText = TipText.Substring(0, 63)
                            NotifyIconMain.Text = TipText
                        Else
                            NotifyIconMain.Icon = DefaultIcon
                            NotifyIconMain.Text = DefaultCaption
                        End If
                    Else
                        NotifyIconMain.Icon = DefaultIcon
                        NotifyIconMain.Text = DefaultCaption
                    End If
                Else
                    NotifyIconMain.Icon = DefaultIcon
                    NotifyIconMain.Text = DefaultCaption
                End If
            Else
                NotifyIconMain.Icon = DefaultIcon
                NotifyIconMain.Text = DefaultCaption
            End If
        End If
        ' Me.DefaultIcon is the field, which the local variable of the same name shadows; the
        ' blink timer restores icons from it.
        Me.DefaultIcon = DefaultIcon


    End Sub


    Private Sub BeendenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        Try
            Logging.TraceInformation("BeendenToolStripMenuItem_Click_Clicked")
            ' FormMain's closing handler is called directly with FormOwnerClosing, so it can veto
            ' the exit through C.Cancel before anything else runs.
            Dim C As New FormClosingEventArgs(CloseReason.FormOwnerClosing, False)
            DefaultFormMain.FormMain_FormClosing(DefaultFormMain, C)

            If TCP_Agent_Sender.TCP.RTS.UserEventManager IsNot Nothing Then
                ' When the shutdown user event returns True, the exit waits about two seconds in
                ' 100 ms sleeps (about 20 of them), pumping messages in between so the UI keeps
                ' processing.
                If TCP_Agent_Sender.TCP.RTS.UserEventManager.ExecuteEvent(TCP_Agent_Sender.TCP.RTS, Server.Events.EventTypes.OnShutDownApplication, True) Then
                    Dim t As DateTime = Now()
                    Do Until Now.Subtract(t).TotalMilliseconds > 2000
                        System.Threading.Thread.Sleep(100)
                        Application.DoEvents()
                    Loop
                End If
            End If

            ' The panel closes only if FormMain did not cancel; closing it runs FormClosing, which
            ' saves settings and hides the tray icon.
            If Not C.Cancel Then
                Me.Close()
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub ToolStripButtonSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EinstellungenToolStripMenuItem.Click
        My.Application.ShowSettings()
    End Sub

    Private Sub Monitor_Show_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Monitor_Show_ToolStripMenuItem.Click
        Server.RTS.FormMonitor.ShowMonitor(DefaultFormMain.MainConfig, My.Application.RTS_Client.RTS_Client_Config)
    End Sub

    Private Sub Monitor_Close_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Monitor_Close_ToolStripMenuItem.Click
        Server.RTS.FormMonitor.CloseMonitor()
    End Sub

    Private Sub FullScreenShow_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FullScreenShow_ToolStripMenuItem.Click
        Server.RTS.FormFullScreen.ShowFullScreen(DefaultFormMain.MainConfig, My.Application.RTS_Client.RTS_Client_Config)
    End Sub

    Private Sub FullScreenClose_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FullScreenClose_ToolStripMenuItem.Click
        Server.RTS.FormFullScreen.CloseFullScreen()
    End Sub

    Private Sub ImmerImVordergundToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImmerImVordergundToolStripMenuItem.Click
        ' The menu check mirrors FormMain.TopMost, and the change is stored in the user settings
        ' and marked Modified, so the timer or FormClosing sends it to the server.
        DefaultFormMain.TopMost = ImmerImVordergundToolStripMenuItem.Checked
        If My.Application.RTS_Client.RTS_Client_Config IsNot Nothing Then
            My.Application.RTS_Client.RTS_Client_Config.UserSetting.MainFormSettings.TopMost = DefaultFormMain.TopMost
            My.Application.RTS_Client.RTS_Client_Config.UserSetting.Modified = True
        End If
    End Sub

    Private Sub MAIN_ContextMenuStrip_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MAIN_ContextMenuStrip.Opening
        Try
            ' Menu state is recomputed on every opening, so the items reflect the current monitor,
            ' full-screen and presence state.
            ImmerImVordergundToolStripMenuItem.Checked = DefaultFormMain.TopMost
            Monitor_Show_ToolStripMenuItem.Visible = CBool(Server.RTS.FormMonitor.CanShow(DefaultFormMain.MainConfig, My.Application.RTS_Client.RTS_Client_Config))
            Monitor_Close_ToolStripMenuItem.Visible = CBool(Server.RTS.FormMonitor.CanClose)
            FullScreenShow_ToolStripMenuItem.Visible = CBool(Server.RTS.FormFullScreen.CanShow(DefaultFormMain.MainConfig, My.Application.RTS_Client.RTS_Client_Config))
            FullScreenClose_ToolStripMenuItem.Visible = CBool(Server.RTS.FormFullScreen.CanClose)
            Server.Presence.PresenceFunctions.InsertPresenceMenu(MAIN_ContextMenuStrip, My.Application._RTS_Client.myActiveQueueMonitor, True, , True)

        Catch ex As Exception
            ' Unlike most handlers here, this one shows errors to the user in a message box.
            Logging.TraceError("Error", "MAIN_ContextMenuStrip_Opening", ex, Log.TraceMessage.DisplayTypes.MsgBox)
        End Try
    End Sub

    Private Sub NotifyIconMain_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIconMain.BalloonTipClicked
        Try
            With DefaultFormMain
                .ShowInTaskbar = True
                ' A balloon click restores FormMain whatever its state, always putting it in the
                ' taskbar and activating it.
                If .WindowState = FormWindowState.Minimized Then DefaultFormMain.WindowState = FormWindowState.Normal
                .Show()
                .Activate()
                .Focus()
            End With

        Catch ex As Exception

        End Try

    End Sub

    Private Sub NotifyIconMain_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIconMain.MouseClick


        ' A single click passes True and may hide FormMain; the double-click handler passes False,
        ' so it only shows the window.
        ClickOnNotifier(True, e)

    End Sub


    Public Sub CBWarningLevelReachedEventHandler(ByVal sender As Object, ByVal e As Server.CallBack.CBWarningLevelReachedEventArgs)

        ' Marshalled like the other INVOKE_ methods and dropped before the handle exists.
        If Me.Created Then
            Me.BeginInvoke(New DELEGATE_CBWarningLevelReachedEventHandler(AddressOf INVOKE_CBWarningLevelReachedEventHandler), sender, e)
        End If
    End Sub
    Public Sub INVOKE_CBWarningLevelReachedEventHandler(ByVal sender As Object, ByVal e As Server.CallBack.CBWarningLevelReachedEventArgs)
        If e IsNot Nothing Then
            Try
                ' The popup closes when there is no warning list, or when both the list and the
                ' unread journal items are empty.
                If e.ListOfWarningCallBacks Is Nothing OrElse (e.ListOfWarningCallBacks.Count = 0 And TCP_Agent_Sender.TCP.RTS.UnreadJournalItmes.Count = 0) Then
                    Server.CallBack.CallBackWarningPopUp.CallBackWarning_Form_Close()
                ElseIf ((_LastWarningCount <> e.ListOfWarningCallBacks.Count) And ToolTipIsShown) _
                  Or e.CallBackItemWasAdded _
                  Or (e.PopUpIntervall > 0 AndAlso Now.Subtract(lastWarningPopup).TotalSeconds > e.PopUpIntervall) Then


                    ' Reached when the count changed while a balloon tip is shown, an item was
                    ' just added, or PopUpIntervall seconds have passed since the last popup. For
                    ' example, with PopUpIntervall at 300 and the last popup 301 seconds ago it
                    ' shows again; a value of 0 turns the interval rule off.
                    Server.CallBack.CallBackWarningPopUp.CallBackWarning_Form.Show(e.ListOfWarningCallBacks, TCP_Agent_Sender.TCP.RTS.UnreadJournalItmes)
                    lastWarningPopup = DateTime.Now
                    ' The time and count recorded here drive the interval and change rules on the
                    ' next event.
                    _LastWarningCount = e.ListOfWarningCallBacks.Count
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End If
    End Sub
    Private Sub NotifyIconMain_BalloonTipClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIconMain.BalloonTipClosed
        ' Once cleared, count changes alone no longer reopen the warning popup until another
        ' balloon tip is shown.
        ToolTipIsShown = False
    End Sub

    Private Sub NotifyIconMain_BalloonTipShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIconMain.BalloonTipShown
        ToolTipIsShown = True
    End Sub

    ''' <summary>
    ''' Builds the main view and the monitor from code functions in the client configuration; it
    ''' does nothing when the configuration is missing.
    ''' </summary>
    Private Sub ExecuteCreateViews()
        Dim Config As WF.Settings.Konfig
        Try
            If My.Application.RTS_Client.RTS_Client_Config IsNot Nothing Then
                Config = My.Application.RTS_Client.RTS_Client_Config.Config
                ' The tab group handler is created once, with DB_Key passed as both arguments,
                ' before any view function runs against the group.
                If Config.FormTableGroup.TabGroubHandler Is Nothing Then
                    Config.FormTableGroup.Create(Config.FormTableGroup.DB_Key, Config.FormTableGroup.DB_Key)
                End If

                ' Only code functions named CREATE_MAINVIEW or CREATE_MONITOR (case ignored) run,
                ' each against the form table group in configuration order; other function groups
                ' are left alone.
                For Each FGroup In Config.FunctionGroups
                    If FGroup.FunctionType = WF.CodeFunctions.FunctionGroup.FunctionTypes.CodeFunction AndAlso FGroup.InternalFunctionName.ToUpper = "CREATE_MAINVIEW" Then
                        FGroup.Execute(Config.FormTableGroup, True, True, Nothing, False)
                    ElseIf FGroup.FunctionType = WF.CodeFunctions.FunctionGroup.FunctionTypes.CodeFunction AndAlso FGroup.InternalFunctionName.ToUpper = "CREATE_MONITOR" Then
                        FGroup.Execute(Config.FormTableGroup, True, True, Nothing, False)
                    End If
                Next
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The icon returned to after a blink phase; it starts grey and SetIcons replaces it.
    ''' </summary>
    Private DefaultIcon As Icon = My.Resources.TS_AgentPanel_Grey

    ''' <summary>
    ''' Marks that icons are in blink mode, so the restore below runs once when the last
    ''' conversation has been seen.
    ''' </summary>
    Private ShowWarning As Boolean = False
    ''' <summary>
    ''' Blink phase, toggled on each tick while conversations are unseen.
    ''' </summary>
    Private Blinc As Boolean
    ''' <summary>
    ''' Tick counter for the periodic settings save.
    ''' </summary>
    Private TTick As Integer = 0
    ''' <summary>
    ''' One timer drives conversation blinking, the periodic user-settings save and the display of a
    ''' parked media contact.
    ''' </summary>
    Private Sub Timer_Blink_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_Blink.Tick
        Try
            If My.Application.RTS_Client Is Nothing Then Exit Sub

            With My.Application.RTS_Client.ConversationManager
                ' While any conversation is unseen, each tick alternates this form, the tray icon
                ' and FormMain between the chat icon and DefaultIcon; the unseen conversation
                ' forms get the chat icon in one phase and the outlined white icon in the other.
                If .UnSeen_Conversations.Count > 0 Then
                    ShowWarning = True
                    Blinc = Not Blinc
                    If Blinc Then
                        Me.Icon = My.Resources.Resources.TS_Chat_Black_32
                        NotifyIconMain.Icon = My.Resources.Resources.TS_Chat_Black_32
                        If DefaultFormMain IsNot Nothing Then DefaultFormMain.Icon = My.Resources.Resources.TS_Chat_Black_32
                        For Each Conversation_Item In .UnSeen_Conversations
                            If Conversation_Item.Conversation_Form IsNot Nothing AndAlso Conversation_Item.Conversation_Form.Created Then
                                Conversation_Item.Conversation_Form.Icon = Me.Icon
                            End If
                        Next

                    Else
                        Me.Icon = DefaultIcon
                        NotifyIconMain.Icon = DefaultIcon
                        If DefaultFormMain IsNot Nothing Then DefaultFormMain.Icon = DefaultIcon
                        For Each Conversation_Item In .UnSeen_Conversations
                            If Conversation_Item.Conversation_Form IsNot Nothing AndAlso Conversation_Item.Conversation_Form.Created Then
                                Conversation_Item.Conversation_Form.Icon = My.Resources.Resources.TS_Chat_OL_White_32
                            End If
                        Next
                    End If
                Else
                    ' After the last conversation is seen, SetIcons restores the connection or
                    ' presence icon, and every conversation form, not only the ones that were
                    ' unseen, gets the outlined icon back.
                    If ShowWarning Then
                        ShowWarning = False
                        SetIcons()
                        If DefaultFormMain IsNot Nothing Then DefaultFormMain.Icon = DefaultIcon

                        For Each Conversation_Item In .AllConversations.Values
                            If Conversation_Item.Conversation_Form IsNot Nothing AndAlso Conversation_Item.Conversation_Form.Created Then
                                Conversation_Item.Conversation_Form.Icon = My.Resources.Resources.TS_Chat_OL_White_32
                            End If
                        Next
                    End If
                End If
                ' The counter counts to 11 and resets, so modified user settings are sent on every
                ' 11th tick, for example ticks 11, 22 and 33.
                TTick += 1
                If TTick > 10 Then
                    TTick = 0
                    If My.Application.RTS_Client.RTS_Client_Config IsNot Nothing Then
                        If My.Application.RTS_Client.RTS_Client_Config.UserSetting.Modified Then
                            My.Application.RTS_Client.Send_SaveUserSetting()
                        End If
                    End If
                End If

            End With
            ' A contact parked by ShowMediaContact stays parked while BlockShow is True and is
            ' shown here on the UI thread once it is False.
            If _ShowMediaContact IsNot Nothing Then
                If Server.Media.MediaContact.BlockShow = False Then
                    INVOKE_ShowMediaContact(_ShowMediaContact)
                End If
            End If
        Catch ex As Exception
            ' Timer errors are traced as warnings only, so the next tick tries again.
            Logging.TraceWarning(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Time of the last left click on the tray icon; because it starts at construction time, a
    ''' click within 5 seconds of startup takes the toggle branch of ClickOnNotifier.
    ''' </summary>
    Private LastClick As System.DateTime = Now()
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()


    End Sub

    Private Sub NotifyIconMain_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIconMain.MouseDoubleClick


        ClickOnNotifier(False, e)

    End Sub

    ''' <summary>
    ''' Only left clicks count. More than 5 seconds after the previous left click, FormMain is
    ''' always restored and the phone-number field focused; within 5 seconds a minimised or hidden
    ''' FormMain is restored, and a normal visible one is hidden and minimised when CanHide is True.
    ''' For example, a single click at 0 s restores it and a single click at 3 s hides it.
    ''' </summary>
    Private Sub ClickOnNotifier(ByVal CanHide As Boolean, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Now.Subtract(LastClick).TotalSeconds > 5 Then
                With DefaultFormMain
                    .ShowInTaskbar = True
                    .WindowState = FormWindowState.Normal
                    .Show()
                    .Activate()
                    .Focus()
                    .ToolStripButtonMakeCallPhoneNumber.Focus()
                End With
            Else
                With DefaultFormMain
                    If .WindowState <> FormWindowState.Normal Or (Not .Visible) Then
                        .ShowInTaskbar = True
                        .WindowState = FormWindowState.Normal
                        .Show()
                        .Activate()
                        .Focus()
                        .ToolStripButtonMakeCallPhoneNumber.Focus()
                    Else
                        If CanHide Then
                            .Hide()
                            .WindowState = FormWindowState.Minimized
                        End If
                    End If
                End With
            End If
            ' Updated on every left click, including clicks that hid the window.
            LastClick = Now()
        End If

    End Sub


    ''' <summary>
    ''' The current telephony line; INVOKE_Initializer and ActiveLineChanged reassign it, which
    ''' moves the event handlers with it.
    ''' </summary>
    Private WithEvents CTI_Line As TK.I_CTI
    Private Delegate Sub DELEGATE_CTI_Line_NewCall(ByVal CTI As TK.I_CTI, ByVal newCall As TK.I_Call)
    Private Sub CTI_Line_NewCall(ByVal CTI As TK.I_CTI, ByVal newCall As TK.I_Call) Handles CTI_Line.NewCall
        If Me.Created Then
            ' Forwarded through BeginInvoke because the handler may open the call info form; the
            ' call is dropped while the handle does not exist.
            Me.BeginInvoke(New DELEGATE_CTI_Line_NewCall(AddressOf INVOKE_CTI_Line_NewCall), CTI, newCall)
        End If
    End Sub
    Private Sub CTI_Line_CallStateChanged(ByVal CTI As TK.I_CTI, ByVal _Call As TK.I_Call) Handles CTI_Line.CallStateChanged
        Try
            ' A failed outgoing sub-call goes through the new-call popup path. When a call ends
            ' with no other active call, unread journal items are checked (011's line keeps a lone
            ' disconnected call as its active call until it is dropped).
            If _Call IsNot Nothing AndAlso _Call.Incoming = False AndAlso _Call.State = TK.I_CTI.CallStates.SubCall_failed Then
                If Me.Created Then
                    Me.BeginInvoke(New DELEGATE_CTI_Line_NewCall(AddressOf INVOKE_CTI_Line_NewCall), CTI, _Call)
                End If
            ElseIf _Call IsNot Nothing AndAlso _Call.State = TK.I_CTI.CallStates.Disconnected AndAlso (CTI.ActiveCall Is Nothing OrElse CTI.ActiveCall Is _Call) Then
                ' Unlike the popup branch, this branch runs directly on the thread that raised the
                ' event, not through BeginInvoke, and any exception is swallowed.
                TCP_Agent_Sender.TCP.RTS.CheckUnreadJournalItmesIn(3000)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only the first CallPopUp_Settings entry is used: a positive InType enables the popup for
    ''' incoming calls and a positive OutType for outgoing ones, and the user also needs
    ''' Allow_CallPopUp. Outgoing calls in the incomingABrandTransferRequest state never pop up, and
    ''' nothing shows when the list is Nothing or empty.
    ''' </summary>
    Private Sub INVOKE_CTI_Line_NewCall(ByVal CTI As TK.I_CTI, ByVal newCall As TK.I_Call)
        Logging.TraceInformation("FromMain-->" & "INVOKE_CTI_Line_NewCall")
        If My.Application.RTS_Client.RTS_Client_Config IsNot Nothing Then
            With My.Application.RTS_Client.RTS_Client_Config
                If .User.Allow_CallPopUp Then
                    If .UserSetting.CallPopUp_Settings IsNot Nothing AndAlso .UserSetting.CallPopUp_Settings.Count > 0 Then

                        If newCall.Incoming AndAlso .UserSetting.CallPopUp_Settings(0).InType > 0 Then
                            Try
                                Logging.TraceInformation("FromMain-->" & "INVOKE_CTI_Line_NewCall -> Must show FormCallInfo")
                                Server.CTI.Form_CallInfo.SharedInstance.Show(Me, TK.TK_Handler.CTI, newCall, .UserSetting.CallPopUp_Settings(0))
                            Catch ex As Exception
                                Logging.TraceError(ex)
                            End Try

                        ElseIf Not newCall.Incoming AndAlso newCall.State <> SyteTra.TK.I_CTI.CallStates.incomingABrandTransferRequest AndAlso .UserSetting.CallPopUp_Settings(0).OutType > 0 Then
                            Try
                                Logging.TraceInformation("FromMain-->" & "INVOKE_CTI_Line_NewCall Out -> Must show FormCallInfo")
                                Server.CTI.Form_CallInfo.SharedInstance.Show(Me, TK.TK_Handler.CTI, newCall, .UserSetting.CallPopUp_Settings(0))
                            Catch ex As Exception
                                Logging.TraceError(ex)
                            End Try
                        End If
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Receives KeyPressed from the process-wide HotKeyHandler once StartHotkeys assigns it.
    ''' </summary>
    Private WithEvents HOTKeyHandler As WF.Settings.HotKeyGroup_Function

    Public Sub StartHotkeys()
        If My.Application.RTS_Client.RTS_Client_Config IsNot Nothing AndAlso My.Application.RTS_Client.RTS_Client_Config.UserSetting IsNot Nothing AndAlso My.Application.RTS_Client.RTS_Client_Config.UserSetting.HotKeyGroup IsNot Nothing Then
            ' A single shared handler is created on first use and reused; it is stopped and then
            ' started with the current user's HotKeyGroup, and this form subscribes to it through
            ' the WithEvents field.
            If WF.Settings.HotKeyGroup_Function.HotKeyHandler Is Nothing Then
                WF.Settings.HotKeyGroup_Function.HotKeyHandler = New WF.Settings.HotKeyGroup_Function
            End If
            WF.Settings.HotKeyGroup_Function.HotKeyHandler.StopHotKeys()
            WF.Settings.HotKeyGroup_Function.HotKeyHandler.StartHotkeys(My.Application.RTS_Client.RTS_Client_Config.UserSetting.HotKeyGroup)
            HOTKeyHandler = WF.Settings.HotKeyGroup_Function.HotKeyHandler
        End If
    End Sub

    Private Sub HOTKeyHandler_KeyPressed(ByVal sender As Object, ByVal e As HotKeys.KeyPressedEvenArgs) Handles HOTKeyHandler.KeyPressed
        ' Hotkey ID 1 takes the active call when it is offering; with no offering call it dials
        ' e.Info only when that is non-blank, so whitespace-only Info does nothing.
        If e.ID = 1 And TK.TK_Handler.CTI.ActiveCall IsNot Nothing AndAlso TK.TK_Handler.CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.OFFERING Then
            'Anruf annehmen

            TK.TK_Handler.CTI.TakeCall(TK.TK_Handler.CTI.ActiveCall.CallId)
            e.Handled = True
        ElseIf e.ID = 1 AndAlso Not String.IsNullOrEmpty(e.Info) AndAlso Not e.Info.Trim = "" Then


            ' If the event arrives already Handled, the number is dialled directly; otherwise the
            ' make-call form opens using the user's ShowMakeCallForm setting and the event is
            ' marked handled.
            If e.Handled Then
                TK.TK_Handler.CTI.MakeCall(e.Info, "", "", False, False, "")

            Else
                Form_MakeCall.Show(Me, e.Info, TCP_Agent_Sender.TCP.RTS.UserHotKeySetting.ShowMakeCallForm)
                e.Handled = True
            End If
        End If
    End Sub


    Private Sub CTI_Line_ActiveLineChanged(ByVal NewCTILine As TK.I_CTI) Handles CTI_Line.ActiveLineChanged
        ' Rebinding the WithEvents field detaches the handlers from the old line and attaches them
        ' to the new one.
        CTI_Line = NewCTILine
    End Sub

End Class
