Imports Microsoft.VisualBasic.ApplicationServices


Imports TS_CC_ADM
Imports TS_CC_ADM.DB
Imports TS_CC_ADM.TK
Imports SyteTra

Imports System.Net
Imports System.IO


Imports System.Threading
Imports System.Runtime.InteropServices

Namespace My
Partial Friend Class MyApplication
    ''' <summary>
    ''' Working-set ceiling in bytes used by StartProcessWatcher. RTS_Client_ConfigChanged
    ''' overwrites it with MaxWorkSetMB * 1000000, so a server value of 300 becomes 300000000.
    ''' </summary>
    Private MaxWorkingSet64 As Long = 240000000 '230MBt

    ''' <summary>
    ''' Passed only to Setup.Configuration when the TCPSERVERSETUP command-line switch is handled at
    ''' startup.
    ''' </summary>
    Private productId As Int32 = 28575
    ''' <summary>
    ''' Set in startup from TCP_Agent_Sender.TCP, so both names refer to the same handler. Shutdown
    ''' disconnects its client and disposes it.
    ''' </summary>
    Public WithEvents TCP_Handler As TCP_Handler
    ''' <summary>
    ''' Set once in MyApplication_Shutdown. The garbage-collector and process-watcher loops test it
    ''' after each sleep and end once it is True.
    ''' </summary>
    Private _shutDown As Boolean
    Private myProcess As Process

    ''' <summary>
    ''' Declared WithEvents so that every "Handles _RTS_Client" method in the RTS region is attached
    ''' when startup assigns the client. Until then, StartupNextInstance treats Nothing as "too
    ''' early".
    ''' </summary>
    Public WithEvents _RTS_Client As TS_CC_ADM.WF.Server.RTS.RTS_Client

    ''' <summary>
    ''' Assigning through this property rebinds all RTS event handlers to the new client object.
    ''' </summary>
    Public Property RTS_Client() As TS_CC_ADM.WF.Server.RTS.RTS_Client
        Get
            Return _RTS_Client
        End Get
        Set(ByVal value As TS_CC_ADM.WF.Server.RTS.RTS_Client)
            _RTS_Client = value
        End Set
    End Property


    Friend Application_Updater As Application_Updater

    Private OnStatApplicationEventExecuteted As Boolean = False

    ''' <summary>
    ''' Each of these three delegates wraps an INVOKE_ method, so BeginInvoke can run it on the main
    ''' form's UI thread.
    ''' </summary>
    Public Delegate Sub DELEGATE_RTS_Client_ReceivedConversation(ByVal Sender As Object, ByVal Conversation As TS_CC_ADM.WF.Server.Conversation.Conversation)
    Public Delegate Sub DELEGATE_RTS_Client_Received_SearchResult(ByVal Sender As Object, ByVal e As TS_CC_ADM.WF.Server.Contact.SearchResult)
    Public Delegate Sub DELEGATE_RTS_Client_Received_ServerInformation(ByVal Sender As Object, ByVal e As TS_CC_ADM.WF.Server.RTS.ServerInformation_EventArgs)


    ''' <summary>
    ''' Reused search-result window. It is created on first need in
    ''' INVOKE_RTS_Client_Received_SearchResult and then only made visible again.
    ''' </summary>
    Public SF As FormSearchResult
    ''' <summary>
    ''' Incremented by each LoginError server message and reset to 0 when a configuration arrives.
    ''' Once it exceeds 1, BeforeLogOn may cancel further automatic logons.
    ''' </summary>
    Private LogInFailed As Integer = 0
    Private gcHelp As Thread
    Private ProcessWatcher As Thread
    ''' <summary>
    ''' Starts at 55 so the first full collection happens after 6 one-minute sleeps (56 ... 61 &gt;
    ''' 60). After that the counter restarts at 0, so later collections need 61 sleeps.
    ''' </summary>
    Private GBCounter As Integer = 55
    ''' <summary>
    ''' Makes the 90 % memory warning appear at most once per process run.
    ''' </summary>
    Private DisplayedWaning As Boolean


    ''' <summary>
    ''' Also called directly from MyApplication_UnhandledException, so it must tolerate running
    ''' before startup finished.
    ''' </summary>
    Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
        Try
            Application.DoEvents()
            Logging.TraceInformation("MyApplication_Shutdown started")
            ' Tells both helper loops to stop. The threads are then aborted, because they may be
            ' inside a 60 s or 30 s sleep.
            _shutDown = True

            If ProcessWatcher IsNot Nothing Then
                If ProcessWatcher.IsAlive Then
                    ProcessWatcher.Abort()
                End If
                ProcessWatcher = Nothing
            End If
            If gcHelp IsNot Nothing Then

                gcHelp.Abort("Application ShutDown!")
                gcHelp = Nothing
            End If
            If TS_CC_ADM.WF.Settings.HotKeyGroup_Function.HotKeyHandler IsNot Nothing Then

                TS_CC_ADM.WF.Settings.HotKeyGroup_Function.HotKeyHandler.Dispose()
                TS_CC_ADM.WF.Settings.HotKeyGroup_Function.HotKeyHandler = Nothing

            End If
            If TS_CC_ADM.TK.TK_Handler.CTI IsNot Nothing Then
                TS_CC_ADM.TK.TK_Handler.CTI.ShutDown()
            End If
        Catch ex As Exception
        End Try


        ' A separate Try, so that a failure while stopping threads, hot keys or CTI still lets the
        ' TCP connection be closed. If startup was cancelled before the handler existed, the
        ' resulting exception is swallowed here.
        Try
            If TCP_Handler.Client IsNot Nothing Then

                TCP_Handler.Client.Disconnect()
            End If

            TCP_Handler.Dispose()

        Catch ex As Exception

        End Try

        Application.DoEvents()

        ' Lists the count and ids of the process threads still alive after cleanup. This shows in
        ' the log which threads outlived the shutdown.
        Dim Threads As String = "Anzahl:" & System.Diagnostics.Process.GetCurrentProcess.Threads.Count & " "
        For Each Thread As System.Diagnostics.ProcessThread In System.Diagnostics.Process.GetCurrentProcess.Threads
            If Thread IsNot Nothing Then Threads = Threads & " ID: " & Thread.Id
        Next
        Logging.TraceInformation("MyApplication_Shutdown finished  Threads:" & Threads)
    End Sub

    ''' <summary>
    ''' The order matters. The setup switch is handled, then logging is set up, then the updater
    ''' runs, then the server address is resolved, then the helper threads start, and finally the
    ''' TCP/RTS objects are created, which activates the RTS event handlers.
    ''' </summary>
    Private Sub MyApplication_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        ThreadTracker.AddThread("MAIN")

        ' A TCPSERVERSETUP argument (case-insensitive prefix) only runs the TCP server setup with
        ' the whole argument and cancels startup. No log writer exists yet at this point.
        For Each Item As String In e.CommandLine
            If Item.ToUpper.StartsWith("TCPSERVERSETUP") Then

                Dim SetupConfig As New Setup.Configuration(Me.productId, "", "")

                SetupConfig.TcpServerSetup(Item, True)
                e.Cancel = True
                Return
            End If
        Next

        ' Logs go to a per-user folder under local application data. The file name is built from a
        ' date pattern.
        Logging.LogWriter = New Log.TS_LogWriter(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\EldeTia\" & My.Application.Info.ProductName & "\Log\" & Environment.UserName, "TSAP_Log_<Date>", ".txt", "dd_MM_yyyy_HH_mm_ss", 30, True, Diagnostics.SourceLevels.Off, True)
        Logging.LogLevel = My.Settings.LogLevel
        Logging.TraceInformation("######################################")
        Logging.TraceInformation("Starte Applikation CYSAREX-AgentPanel Version " & My.Application.Info.Version.ToString)


        TS_Help.Helper.HelpFile_Name = "CYSAREX-AgentPanel"


        For Each Item As String In e.CommandLine
            ' Expects "EDITHELP=<value>": only a value of exactly "1" turns edit mode on. If there
            ' is no "=", the index error is swallowed and EditMode keeps its previous value.
            If Item.ToUpper.StartsWith("EDITHELP") Then
                Try
                    TS_Help.Helper.EditMode = Item.Split("="c)(1).Equals("1")
                Catch ex As Exception

                End Try

            End If
        Next


        ' The updater is built from the saved settings. RTS_Client_ConfigChanged later replaces
        ' the same three values with server-supplied ones and reruns the update check.
        Application_Updater = New Application_Updater(My.Settings.UpdatePath, My.Settings.UpdateServer, My.Settings.AutoUpdate)

        ' If the update requires a restart, startup is cancelled so that the main form never opens
        ' in this process.
        If Application_Updater.UpdateAtApplicationStartup = Application_Updater.UpdateResults.NeedRestart Then
            e.Cancel = True
            Return
        End If

        If (System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Logo1.png")) Then
            SyteTra.TS_Dialog_Form.Logo = New System.Drawing.Bitmap(My.Application.Info.DirectoryPath & "\Logo1.png")
        End If

        Global_Settings._Setting.TK = 10

         
        If String.IsNullOrEmpty(My.Settings.ServerName) OrElse
                    My.Settings.ServerName.Trim = "127.0.0.1" OrElse
                    My.Settings.ServerName.Trim.ToLower = "localhost" Then
            Try

                Dim strDomain = Environment.GetEnvironmentVariable("USERDNSDOMAIN")
                If String.IsNullOrEmpty(strDomain) Then
                    ' Jumps to the Catch below, which falls back to the configured name and port.
                    Throw New Exception("Environment variable 'USERDNSDOMAIN' not set")
                End If
                ' Placeholder {1} comes first, so a domain "AB.CD" yields the query
                ' "_tsserver._tcp.ab.cd", lower-cased.
                Dim strQuery = String.Format("{1}._tcp.{0}", strDomain, "_tsserver").ToLower
                Logging.TraceInformation(String.Format("Query DNS for srv record '{0}'", strQuery))
                Dim lstRecords = SyteTra.Dns.GetSrvRecords(strQuery)
                If lstRecords.Count > 0 Then

                    ' Only the first returned record is used. No priority or weight selection
                    ' happens here.
                    Dim objRecord = lstRecords.Item(0)
                    Logging.TraceInformation(String.Format("Record found: '{0}'", objRecord))
                    Global_Settings._Setting.TS_CCO_Name = objRecord.Host
                    Global_Settings._Setting.TS_CCO_Port = objRecord.Port
                Else

                    Logging.TraceInformation("No record found")

                    ' With no record and an empty configured name, the global server name and port
                    ' are left untouched.
                    If Not String.IsNullOrEmpty(My.Settings.ServerName) Then
                        Logging.TraceInformation(String.Format("Using: {0}:{1}", My.Settings.ServerName, My.Settings.ServerPort))
                        Global_Settings._Setting.TS_CCO_Name = My.Settings.ServerName
                        Global_Settings._Setting.TS_CCO_Port = My.Settings.ServerPort
                    End If
                End If

            Catch ex As Exception
                Logging.TraceInformation(ex)
                Logging.TraceInformation(String.Format("Using: {0}:{1}", My.Settings.ServerName, My.Settings.ServerPort))
                ' Unlike the no-record branch, the fallback here assigns the configured values
                ' even when the name is empty.
                Global_Settings._Setting.TS_CCO_Name = My.Settings.ServerName
                Global_Settings._Setting.TS_CCO_Port = My.Settings.ServerPort

            End Try
        Else
            TS_CC_ADM.DB.Global_Settings._Setting.TS_CCO_Name = My.Settings.ServerName
            TS_CC_ADM.DB.Global_Settings._Setting.TS_CCO_Port = My.Settings.ServerPort
        End If


        TS_CC_ADM.TCP_Agent_Sender.Ignore_DC_Commands = True
        Logging.LogWriter.DisablePopUpWarnings = False

        ' The helper threads start before the TCP client exists, so memory monitoring covers the
        ' whole connected session.
        StartHelpThreads()


        ' The handler is stored in the shared TCP_Agent_Sender.TCP first. The lines below take
        ' both the application handler and the RTS client from that same object.
        TS_CC_ADM.TCP_Agent_Sender.TCP = New TS_CC_ADM.TCP_Handler(New SyteTra.TCP.TCP_Client())

        My.Application.TCP_Handler = TS_CC_ADM.TCP_Agent_Sender.TCP


        ' Assigning here wires the WithEvents handlers. Events raised by the RTS client before
        ' this line are not seen by this class.
        My.Application.RTS_Client = My.Application.TCP_Handler.RTS

        Logging.TraceInformation("MyApplication_Startup_finished")

    End Sub
#Region "RTS"

    ''' <summary>
    ''' Logon is cancelled only after at least two login errors and only while the main form is
    ''' missing, hidden or minimized. In all other cases the event arguments are left unchanged.
    ''' </summary>
    Private Sub _RTS_Client_BeforeLogOn(ByVal Sender As Object, ByVal e As TS_CC_ADM.WF.Server.RTS.BeforeLogOnEventArgs) Handles _RTS_Client.BeforeLogOn
        If Me.LogInFailed > 1 Then


            Try
                If Form_Main_AgentPanel.DefaultFormMain Is Nothing OrElse
                    Not Form_Main_AgentPanel.DefaultFormMain.Visible OrElse
                    Form_Main_AgentPanel.DefaultFormMain.WindowState = FormWindowState.Minimized Then

                    e.Cancel = True
                Else
                    e.Cancel = False
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try

        End If
    End Sub

    Private Sub CBWarningLevelReachedEventHandler(ByVal sender As Object, ByVal e As TS_CC_ADM.WF.Server.CallBack.CBWarningLevelReachedEventArgs) Handles _RTS_Client.CBWarningLevelReached
        If Form_Main_AgentPanel.SharedInstance IsNot Nothing Then
            Form_Main_AgentPanel.SharedInstance.CBWarningLevelReachedEventHandler(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Runs whenever the server delivers configuration. A Nothing configuration skips all setup but
    ''' still reinitializes the main form.
    ''' </summary>
    Private Sub RTS_Client_ConfigChanged(ByVal Sender As Object) Handles _RTS_Client.ConfigChanged
        Logging.TraceInformation("RecieveEvent RTS_Client.ConfigChanged")

        If RTS_Client.RTS_Client_Config IsNot Nothing Then
            LogInFailed = 0
            If Not String.IsNullOrEmpty(RTS_Client.RTS_Client_Config.HelpFile) Then

                TS_Help.Helper.HelpFile_Name = RTS_Client.RTS_Client_Config.HelpFile
            End If

            ' The TK location settings are applied before the TK handler and the CTI are created
            ' further down, which read those settings.
            RTS_Client.RTS_Client_Config.TK_Location.SetSetting()

            ' The value is converted to Long before multiplying, so the product is computed as
            ' Long.
            Me.MaxWorkingSet64 = CLng(RTS_Client.RTS_Client_Config.MaxWorkSetMB) * 1000000
            Global_Settings._Setting.MaxOfferingDuration = RTS_Client.RTS_Client_Config.MaxOfferingDuration

            ' The three update settings are compared one by one. The settings are saved, and the
            ' update check rerun, only when at least one of them differs.
            Dim changed As Boolean = False
            If My.Settings.UpdatePath <> RTS_Client.RTS_Client_Config.UpdatePath Then
                My.Settings.UpdatePath = RTS_Client.RTS_Client_Config.UpdatePath
                changed = True
            End If

            If My.Settings.UpdateServer <> RTS_Client.RTS_Client_Config.UpdateServer Then
                My.Settings.UpdateServer = RTS_Client.RTS_Client_Config.UpdateServer
                changed = True
            End If
            If My.Settings.AutoUpdate <> RTS_Client.RTS_Client_Config.AutoUpdate Then
                My.Settings.AutoUpdate = RTS_Client.RTS_Client_Config.AutoUpdate
                changed = True
            End If

            If changed Then
                My.Settings.Save()

                Application_Updater.UpdatePath = My.Settings.UpdatePath
                Application_Updater.UpdateServer = My.Settings.UpdateServer
                Application_Updater.AutoUpdate = My.Settings.AutoUpdate
                ' When the new update source requires a restart, both main form references are
                ' closed and the method returns, skipping CTI, database and form initialization.
                If Application_Updater.UpdateAtApplicationStartup = Application_Updater.UpdateResults.NeedRestart Then
                    If Form_Main_AgentPanel.DefaultFormMain IsNot Nothing Then
                        Form_Main_AgentPanel.DefaultFormMain.Close()
                    End If
                    If Form_Main_AgentPanel.SharedInstance IsNot Nothing Then
                        Form_Main_AgentPanel.SharedInstance.Close()
                    End If

                    Return
                End If

            End If


            Dim AgentID As String = Global_Settings.MyUser

            ' A TK handler is created only when none is current, so repeated configuration
            ' messages don't create another one.
            If TK_Handler.Current_Handler Is Nothing Then

                Dim TK As New TK_Handler(Form_Main_AgentPanel.SharedInstance, RTS_Client.RTS_Client_Config.TK_Location.TK_Setting)
            End If

            If TS_CC_ADM.TK.TK_Handler.CTI IsNot Nothing Then

                ' The CTI is initialized and opened once, with the configured agent ID and TAPI
                ' provider name. Incoming ACD call handling is switched off before Initialize.
                If Not TK_Handler.CTI.IsInitialised Then
                    TK_Handler.HandleIncommincACDCalls = False
                    TS_CC_ADM.TK.TK_Handler.CTI.Initialize()
                    TS_CC_ADM.TK.TK_Handler.CTI.Open(RTS_Client.RTS_Client_Config.User.AgentID, RTS_Client.RTS_Client_Config.TK_Location.TapiProviderName)
                End If


                ' The agent status handler is linked only when a queue monitor with a line exists.
                ' The TK settings below are refreshed on every configuration change.
                If RTS_Client.myQueueMonitor IsNot Nothing AndAlso
                    RTS_Client.myQueueMonitor.T_Line IsNot Nothing Then
                    TS_CC_ADM.TK.TK_Handler.CTI.AgentStatusHandler = RTS_Client.myQueueMonitor.T_Line.AgentStatusHandler
                End If

                TS_CC_ADM.TK.TK_Handler.CTI.TK_Settings = RTS_Client.RTS_Client_Config.TK_Location.TK_Setting
            End If


            If Not String.IsNullOrEmpty(RTS_Client.RTS_Client_Config.MainConnectionString) Then
                Logging.TraceInformation(RTS_Client.RTS_Client_Config.MainConnectionString)

                ' The main database is connected only while no connection exists. A changed
                ' connection string in a later configuration therefore does not reconnect.
                If SyteTra.DB.DBConnection.Connections.Count = 0 Then
                    If Global_Settings.ConnectMain(RTS_Client.RTS_Client_Config.MainConnectionString, 1, False, RTS_Client.RTS_Client_Config.DBUserName, RTS_Client.RTS_Client_Config.DBPassword) Then

                    End If
                End If
            Else
                Logging.TraceInformation("Keine CS!!!!")
            End If

        End If
        If Form_Main_AgentPanel.SharedInstance IsNot Nothing Then
            Form_Main_AgentPanel.SharedInstance.Initialize()
        End If


        ' The user event manager and the "CommonFunctions.Initialize" function code run after the
        ' main form has been initialized.
        If RTS_Client.RTS_Client_Config IsNot Nothing Then
            RTS_Client.UserEventManager.Init(RTS_Client)

            RTS_Client.RTS_Client_Config.ExecuteInternalFunctionCode("CommonFunctions", "Initialize", RTS_Client, Nothing)
        End If


    End Sub

    Private Sub _RTS_Client_PresenceInfoChanged(ByVal Sender As Object, ByVal e As TS_CC_ADM.WF.Server.RTS.PresenceChangedEventArgs) Handles _RTS_Client.PresenceInfoChanged
        ' Presence changes are applied only when they concern this client's own SIP address. Other
        ' users' presence is ignored here.
        If e.PresenceInfo.DB_Key = _RTS_Client.SIPAddress Then
            _RTS_Client.PresenceInfo = e.PresenceInfo
            If Form_Main_AgentPanel.SharedInstance IsNot Nothing Then
                Form_Main_AgentPanel.SharedInstance.SetPresence()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Server events are handed to the main form's UI thread with BeginInvoke. The Created check is
    ''' needed because BeginInvoke requires a window handle. Results that arrive before the form
    ''' exists are dropped.
    ''' </summary>
    Private Sub _RTS_Client_Received_SearchResult(ByVal Sender As Object,
                                                  ByVal e As TS_CC_ADM.WF.Server.Contact.SearchResult) Handles _RTS_Client.Received_SearchResult
        Try


            If Form_Main_AgentPanel.SharedInstance IsNot Nothing AndAlso Form_Main_AgentPanel.SharedInstance.Created Then
                Form_Main_AgentPanel.SharedInstance.BeginInvoke(New DELEGATE_RTS_Client_Received_SearchResult(AddressOf INVOKE_RTS_Client_Received_SearchResult), New Object() {Sender, e})
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub INVOKE_RTS_Client_Received_SearchResult(ByVal Sender As Object,
                                                    ByVal e As TS_CC_ADM.WF.Server.Contact.SearchResult)
        Try

            ' Only search results of other types than Phone, SuggestNumbers, FaxComplExt and
            ' HistoryResult, and with DB_Key = 1, are displayed.
            If Not e.SearchType = TS_CC_ADM.WF.Server.Contact.SearchResult.SearchTypes.Phone AndAlso
                Not e.SearchType = TS_CC_ADM.WF.Server.Contact.SearchResult.SearchTypes.SuggestNumbers AndAlso
                Not e.SearchType = TS_CC_ADM.WF.Server.Contact.SearchResult.SearchTypes.FaxComplExt AndAlso
                Not e.SearchType = TS_CC_ADM.WF.Server.Contact.SearchResult.SearchTypes.HistoryResult AndAlso
                e.DB_Key = 1 Then
                If Form_Main_AgentPanel.DefaultFormMain IsNot Nothing Then
                    ' The main form gets the first chance. If it reports that it displayed the
                    ' result, the separate result window is not used.
                    If Form_Main_AgentPanel.DefaultFormMain.ShowSearchResult(e) Then
                        Return
                    End If

                End If


                ' The result window is created and shown once, then reused for every later result.
                If SF Is Nothing Then
                    SF = New FormSearchResult()
                    SF.Show()
                End If
                SF.Visible = True

                SF.SetSearchResult(e)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub RTS_Client_Received_ServerInformation(ByVal Sender As Object,
                                                  ByVal e As TS_CC_ADM.WF.Server.RTS.ServerInformation_EventArgs) Handles _RTS_Client.Received_ServerInformation
        If Form_Main_AgentPanel.SharedInstance IsNot Nothing AndAlso Form_Main_AgentPanel.SharedInstance.Created Then
            Form_Main_AgentPanel.SharedInstance.BeginInvoke(New DELEGATE_RTS_Client_Received_ServerInformation(AddressOf INVOKE_RTS_Client_Received_ServerInformation), New Object() {Sender, e})
        End If
    End Sub

    Private Sub INVOKE_RTS_Client_Received_ServerInformation(ByVal Sender As Object,
                                                    ByVal e As TS_CC_ADM.WF.Server.RTS.ServerInformation_EventArgs)

        ' With ShowIcon off, every server information message is ignored, including login errors.
        ' LogInFailed then never grows.
        If My.Settings.ShowIcon = False Then
            Exit Sub
        End If

        Select Case e.InfoType

            Case WF.Server.RTS.ServerInformation_EventArgs.InfoTyps.LoginError
                Logging.TraceWarning("Anmeldung fehlgeschlagen :" & e.Info, Nothing, SyteTra.Log.TraceMessage.DisplayTypes.MsgBox)
                ' This counter is what BeforeLogOn compares against before the next logon attempt.
                LogInFailed += 1
                SetInfoText(e.Info, False)

            ' On connection, the main form is restored and brought to the front. Focus goes to the
            ' phone number field so the agent can dial at once.
            Case WF.Server.RTS.ServerInformation_EventArgs.InfoTyps.TCPConnected
                If Form_Main_AgentPanel.DefaultFormMain IsNot Nothing Then

                    With Form_Main_AgentPanel.DefaultFormMain
                        .Show()

                        If .WindowState = FormWindowState.Minimized Then
                            .WindowState = FormWindowState.Normal
                        End If
                        WinAPI.User32.SetForegroundWindow(.Handle)
                        ' Processes pending messages so that the form is shown and activated
                        ' before focus is set on its tool strip control.
                        My.Application.DoEvents()
                        .ToolStripButtonMakeCallPhoneNumber.Focus()
                        .ToolStripButtonMakeCallPhoneNumber.Select()

                    End With
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Writes the text to the main form's label only when that form exists.
    ''' </summary>
    Public Sub SetInfoText(ByVal Text As String, ByVal MustShow As Boolean)
        If Form_Main_AgentPanel.DefaultFormMain IsNot Nothing Then
            Form_Main_AgentPanel.DefaultFormMain.Label1.Text = Text
        End If
    End Sub


    Private Sub _RTS_Client_Received_UMSCommand(ByVal Sender As Object, ByVal e As TS_CC_ADM.WF.Server.RTS.UMSCommand_EventArgs) Handles _RTS_Client.Received_UMSCommand
        If TypeOf (e.UMSCommand) Is WF.Server.UMS.UMSCall_PickUp Then


            Dim PickUp As WF.Server.UMS.UMSCall_PickUp = CType(e.UMSCommand, WF.Server.UMS.UMSCall_PickUp)
            Select Case PickUp.Command

                Case WF.Server.UMS.UMSCall_PickUp.PickUpCommands.PickUp
                    Exit Sub
                Case WF.Server.UMS.UMSCall_PickUp.PickUpCommands.PickUpError
                    Exit Sub
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Conversations are marshalled to the UI thread like search results. They are shown with the
    ''' main form as owner.
    ''' </summary>
    Private Sub _RTS_Client_ReceivedConversation(ByVal Sender As Object, ByVal Conversation As TS_CC_ADM.WF.Server.Conversation.Conversation) Handles _RTS_Client.ReceivedConversation

        If Form_Main_AgentPanel.SharedInstance IsNot Nothing AndAlso Form_Main_AgentPanel.SharedInstance.Created Then
            Form_Main_AgentPanel.SharedInstance.BeginInvoke(New DELEGATE_RTS_Client_ReceivedConversation(AddressOf INVOKE_RTS_Client_ReceivedConversation), New Object() {Sender, Conversation})
        End If
    End Sub

    Private Sub INVOKE_RTS_Client_ReceivedConversation(ByVal Sender As Object, ByVal Conversation As TS_CC_ADM.WF.Server.Conversation.Conversation)
        Try

            RTS_Client.ConversationManager.ShowConversation(Conversation, Form_Main_AgentPanel.DefaultFormMain, False)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the settings dialog modally. On OK, the settings are saved and the main form is
    ''' reinitialized. The dialog is disposed in either case.
    ''' </summary>
    Private Sub RTS_Client_SettingsClicked(ByVal sender As Object,
                                           ByVal e As WF.Server.RTS.RequestClientSettingsEventArgs) Handles _RTS_Client.SettingsClicked

        If Form_Main_AgentPanel.SharedInstance IsNot Nothing Then

            Dim FS As New FormSettings

            If FS.ShowDialog(Form_Main_AgentPanel.DefaultFormMain, RTS_Client, e) = Windows.Forms.DialogResult.OK Then
                My.Settings.Save()
                Form_Main_AgentPanel.SharedInstance.Initialize()
            End If
            FS.Dispose()
        End If

    End Sub


    Private Sub _RTS_Client_ObjectClicked(ByVal Sender As Object, ByVal e As TS_CC_ADM.WF.Server.RTS.ObjectClicked_EventArgs) Handles _RTS_Client.ObjectClicked
        If Form_Main_AgentPanel.SharedInstance IsNot Nothing Then

            ' Show and ShowJournal both restore and activate the main form. Only ShowJournal
            ' passes True to ShowJounal.
            If e.Command = WF.Server.RTS.ObjectClicked_EventArgs.ObjectClicked.Show Or
                e.Command = WF.Server.RTS.ObjectClicked_EventArgs.ObjectClicked.ShowJournal Then
                If Form_Main_AgentPanel.DefaultFormMain IsNot Nothing Then
                    With Form_Main_AgentPanel.DefaultFormMain
                        .ShowInTaskbar = True

                        If .WindowState = FormWindowState.Minimized Then
                            .WindowState = FormWindowState.Normal
                        End If
                        .Show()
                        .Activate()
                        .Focus()
                    End With

                    Form_Main_AgentPanel.DefaultFormMain.ShowJounal(e.Command = WF.Server.RTS.ObjectClicked_EventArgs.ObjectClicked.ShowJournal)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the same dialog as the server's SettingsClicked event, with this application as sender
    ''' and no request arguments.
    ''' </summary>
    Friend Sub ShowSettings()
        RTS_Client_SettingsClicked(Me, Nothing)
    End Sub


    ''' <summary>
    ''' Every connect or disconnect reinitializes the main form. An error, including a missing form,
    ''' is only logged.
    ''' </summary>
    Private Sub RTS_Client_TCP_StateChange(ByVal Connected As Boolean) Handles _RTS_Client.TCP_StateChange
        Try
            Form_Main_AgentPanel.SharedInstance.Initialize()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Runs in this first instance when the application is launched again.
    ''' </summary>
    Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance

        Try
            ' If startup has not yet created the RTS client, the call is skipped.
            If _RTS_Client Is Nothing Then
                Logging.TraceInformation("MyApplication_StartupNextInstance - Ignore because too fast after app-start")
                Return
            End If

            Logging.TraceInformation("MyApplication_StartupNextInstance")


            ' A second launch without arguments brings the main form back. Both branches show,
            ' activate and focus it. The first branch also restores the window state and the
            ' taskbar entry.
            If e.CommandLine.Count = 0 Then
                If Form_Main_AgentPanel.DefaultFormMain IsNot Nothing Then
                    With Form_Main_AgentPanel.DefaultFormMain

                        If .WindowState <> FormWindowState.Normal Or
                            Not .Visible Then
                            .ShowInTaskbar = True
                            .WindowState = FormWindowState.Normal
                            .Show()
                            .Activate()
                            .Focus()
                        Else
                            .Show()
                            .Activate()
                            .Focus()
                        End If
                    End With
                End If

            Else
                If RTS_Client IsNot Nothing AndAlso
                    RTS_Client.RTS_Client_Config IsNot Nothing AndAlso
                    RTS_Client.RTS_Client_Config.CommandLineAnalyser IsNot Nothing Then
                    ' With arguments, execution is handed to the server-configured command-line
                    ' analyser. Bringing the window to the foreground is suppressed, so the
                    ' analyser decides what is shown.
                    RTS_Client.RTS_Client_Config.CommandLineAnalyser.Execute(e)
                End If
                e.BringToForeground = False
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Logging.TraceError("MyApplication_UnhandledException", e.Exception)
        ' The application is marked to exit, and the shutdown cleanup is run directly with the
        ' exception arguments as sender.
        e.ExitApplication = True
        MyApplication_Shutdown(e, Nothing)
    End Sub

    ''' <summary>
    ''' Each thread is started in its own Try, so a failure to start one does not prevent the other.
    ''' </summary>
    Public Sub StartHelpThreads()
        Try


            gcHelp = New Thread(AddressOf StartGarbageCollector)
            gcHelp.Priority = ThreadPriority.Normal
            gcHelp.Name = "GC-Collector"
            gcHelp.Start()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try


        Try

            ProcessWatcher = New Threading.Thread(AddressOf StartProcessWatcher)
            ProcessWatcher.Name = "ProcessWatcher"
            ProcessWatcher.Priority = ThreadPriority.AboveNormal

            ProcessWatcher.Start()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    Public Sub StartGarbageCollector()
        ThreadTracker.AddThread("GarbageCollector")

        ' The loop wakes once a minute. A full collection is forced only when the counter passes
        ' 60, and memory is logged before and after the collection.
        While _shutDown = False
            Thread.Sleep(60000) '1 min
            GBCounter += 1

            If GBCounter > 60 Then
                Try
                    GBCounter = 0
                    Logging.TraceInformation("Memory used before GC-collection: " & System.GC.GetTotalMemory(False))
                    GC.Collect(2)
                Catch ex As Exception
                    Logging.TraceError("GarbageCollector", "GarbageCollector", ex, SyteTra.Log.TraceMessage.DisplayTypes.MsgBox)
                End Try
                ' Passing True makes GetTotalMemory wait for collection to finish, so the number
                ' logged after the collection reflects memory still in use.
                Logging.TraceInformation(String.Format("Memory used after full GC-collection: {0}", System.GC.GetTotalMemory(True)))
            Else
                Logging.TraceInformation("Suspend  GC.Collect")

            End If
        End While


    End Sub

    ''' <summary>
    ''' Checks the working set every 30 s against three thresholds. With the default ceiling of
    ''' 240000000 bytes, these are 192000000 (80 %), 216000000 (90 %) and 240000000.
    ''' </summary>
    Public Sub StartProcessWatcher()
        ThreadTracker.AddThread("ProcessWatcher")
        myProcess = Process.GetCurrentProcess()
        While _shutDown = False
            Thread.Sleep(30000) '30 Sekunden


            Try
                If myProcess IsNot Nothing Then
                    myProcess.Refresh()
                    ' The 80 % warning shows a message box again on every check for as long as
                    ' memory stays above that threshold.
                    If myProcess.WorkingSet64 > MaxWorkingSet64 * 0.80 Then
                        Logging.TraceWarning("M: " & myProcess.PagedMemorySize64 & " VM: " & myProcess.WorkingSet64, Nothing, SyteTra.Log.TraceMessage.DisplayTypes.MsgBox)
                    End If
                    If Not DisplayedWaning AndAlso
                        myProcess.WorkingSet64 > MaxWorkingSet64 * 0.90 Then
                        DisplayedWaning = True
                        Logging.TraceWarning("Die Applikation CYSAREX-AgentPanel benötigt unerwartet viel Arbeitsspeicher. ")
                    End If
                    ' Above the ceiling, an error is logged and, after 5 s, the process is killed.
                    ' Kill ends the process immediately, so the Shutdown handler does not run.
                    If myProcess.WorkingSet64 > MaxWorkingSet64 Then
                        Logging.TraceError("Die Applikation CYSAREX-AgentPanel benötigt zu viel Arbeitsspeicher, und wird daher beendet!")
                        Thread.Sleep(5000) '5 Sekunden
                        myProcess.Kill()
                    End If
                End If
            Catch ex As Exception
            End Try

        End While
    End Sub

    ''' <summary>
    ''' Sender must be a Control. If it belongs to the main form, the number is entered there and
    ''' the form's own call button is clicked. Otherwise the call is placed directly through the CTI
    ''' with the project code and CLI.
    ''' </summary>
    Private Sub RTS_Client_Want_MakeCall(ByVal Sender As Object, ByVal PhoneNumber As String, ByVal ProjectCode As String, ByVal CLI As String) Handles _RTS_Client.Want_MakeCall
        Dim C As Control = CType(Sender, Control)
        C.FindForm()
        If Form_Main_AgentPanel.DefaultFormMain IsNot Nothing AndAlso
            C.FindForm.Handle = Form_Main_AgentPanel.DefaultFormMain.Handle Then
            With Form_Main_AgentPanel.DefaultFormMain
                .ToolStripButtonMakeCallPhoneNumber.Text = PhoneNumber
                .ToolStripButton_MakeCall.PerformClick()
                ' Stops the main form's key-click timer after the programmatic call has started.
                .Timer_KeyClick.Stop()
            End With
        Else
            If TK_Handler.CTI IsNot Nothing Then
                TK_Handler.CTI.MakeCall(PhoneNumber, ProjectCode, CLI, False, False, "")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Uses the RTS object reached through TCP_Agent_Sender.TCP, the same handler that startup
    ''' stored in TCP_Handler. Nothing happens until a configuration has been received.
    ''' </summary>
    Private Sub _RTS_Client_Received_MediaContact(ByVal Sender As Object, ByVal e As TS_CC_ADM.WF.Server.RTS.MediaContact_EventArgs) Handles _RTS_Client.Received_MediaContact
        Try
            If TCP_Agent_Sender.TCP.RTS.RTS_Client_Config Is Nothing Then
                Exit Sub
            End If

            ' Only contacts assigned to this agent's media user are handled. A dialing contact is
            ' accepted automatically with that user's ID when AutoAccept is set; otherwise the
            ' agent is asked. A connected contact is shown.
            If e.MediaContact.State = WF.Server.Media.MediaContact.CCContactState.Dialing Then

                If TCP_Agent_Sender.TCP.RTS.IsMyMediaUser(e.MediaContact.AssignedAgent) Then
                    If e.MediaContact.AutoAccept Then
                        e.MediaContact.AcceptCCContact(TCP_Agent_Sender.TCP.RTS.MyMediaUser.Id)
                    Else
                        Form_Main_AgentPanel.SharedInstance.ShowAcceptMediaContact(e.MediaContact)
                    End If

                End If
            ElseIf e.MediaContact.State = WF.Server.Media.MediaContact.CCContactState.Connected Then

                If TCP_Agent_Sender.TCP.RTS.IsMyMediaUser(e.MediaContact.AssignedAgent) Then
                    Form_Main_AgentPanel.SharedInstance.ShowMediaContact(e.MediaContact)

                End If
            End If


        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub
End Class
End Namespace
