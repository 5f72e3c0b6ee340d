Imports System.Reflection
Imports System.Xml.Linq
Imports TS_AgentPanel
Imports TS_CC_ADM

''' <summary>The panel's start, run through its own classes against the server stand-in.</summary>
<TestCaseOrderer("TSAgentPanel.Tests.ExitLast", "TSAgentPanel.Tests")>
Public Class PanelTests
    Implements IClassFixture(Of PanelFixture)

    ''' <summary>
    ''' The class fixture is created once for all tests of this class, so they share the one running
    ''' panel and server. What one test changes stays for the next, which is why the exit test has
    ''' to run last.
    ''' </summary>
    Private ReadOnly F As PanelFixture

    Public Sub New(ByVal Fixture As PanelFixture)
        F = Fixture
    End Sub

    ''' <summary>
    ''' Calls a non-public instance method by name, as its event would, with Args passed as its
    ''' parameters.
    ''' </summary>
    Private Shared Sub CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args As Object())
        Target.GetType.GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Target, Args)
    End Sub

    <Fact>
    Public Sub LogOn_WrongPasswordShowsTheError_RightOneShowsTheAgentWindow()
        ' The fixture's first logon used the wrong password, and the label showed an error
        ' containing falsch.
        Assert.Contains("falsch", F.ErrorShown)
        Assert.True(F.WindowShown)
        ' The logged-on user's agent id, 201, read on the UI thread.
        Assert.Equal("201", F.OnUI(Function() F.App.RTS_Client.RTS_Client_Config.User.AgentID))
        Assert.True(F.OnUI(Function() F.App.RTS_Client.Connected))
    End Sub

    <Fact>
    Public Sub TrayMenu_AlwaysOnTop_Monitor_FullScreen_AndPresenceAtTheServer()
        Dim Tray = Form_Main_AgentPanel.SharedInstance
        ' Both clicks and the read of Modified run in one UI call, so the flag is read right after
        ' the clicks changed the user settings.
        Dim Modified = F.OnUI(Function()
                                  Tray.ImmerImVordergundToolStripMenuItem.PerformClick()
                                  Tray.Monitor_Show_ToolStripMenuItem.PerformClick()
                                  Return F.App.RTS_Client.RTS_Client_Config.UserSetting.Modified
                              End Function)
        Assert.True(Modified)
        Assert.True(F.OnUI(Function() Form_Main_AgentPanel.DefaultFormMain.TopMost))
        ' FormMonitor.CanClose is True while the monitor is shown and False after its Close item;
        ' the full-screen window behaves the same way below.
        Assert.True(F.OnUI(Function() WF.Server.RTS.FormMonitor.CanClose))
        F.OnUI(Function()
                   Tray.Monitor_Close_ToolStripMenuItem.PerformClick()
                   Tray.FullScreenShow_ToolStripMenuItem.PerformClick()
                   Return True
               End Function)
        Assert.False(F.OnUI(Function() WF.Server.RTS.FormMonitor.CanClose))
        Assert.True(F.OnUI(Function() WF.Server.RTS.FormFullScreen.CanClose))
        F.OnUI(Function()
                   Tray.FullScreenClose_ToolStripMenuItem.PerformClick()
                   ' The menu's Opening handler runs first so that the menu holds its presence
                   ' items; First then fails if none is titled Busy.
                   CallPrivate(Tray, "MAIN_ContextMenuStrip_Opening", Tray.MAIN_ContextMenuStrip, New ComponentModel.CancelEventArgs)
                   Tray.MAIN_ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Busy").PerformClick()
                   Return True
               End Function)
        Assert.False(F.OnUI(Function() WF.Server.RTS.FormFullScreen.CanClose))
        ' The presence goes to the server and back, so the state is polled rather than read once.
        Assert.True(PanelFixture.WaitFor(Function() F.OnUI(Function() F.App.RTS_Client.PresenceInfo.State) = "Busy"))
    End Sub

    ''' <summary>Opens the settings dialog as the tray menu does, runs Act in it, then cancels it.</summary>
    Private Sub InTheSettings(ByVal Act As Action(Of FormSettings))
        ' The answer is registered before the dialog opens. Setting DialogResult on a form shown
        ' modally closes that form.
        AnswerWhenOpen(Function() Application.OpenForms.OfType(Of FormSettings).FirstOrDefault,
                       Sub(FS)
                           Act(CType(FS, FormSettings))
                           FS.DialogResult = DialogResult.Cancel
                       End Sub)
        F.OnUI(Function()
                   F.App.ShowSettings()
                   Return True
               End Function)
    End Sub

    <Fact>
    Public Sub Settings_ShowsTheUserSettingsAndAbout_AboutSavesTheLogLevel()
        Dim Nodes As New List(Of String)
        ' Collects the texts of all nodes in the settings tree.
        InTheSettings(Sub(FS) Nodes.AddRange(FS.UserSettings_TS_TreePropertyControl.TS_TreeView1.AllNodes.Select(Function(n) n.Text)))
        Assert.Contains("Über CYSAREX-AgentPanel", Nodes)
        Assert.Contains("Eigene Einstellungen", Nodes)

        F.OnUI(Function()
                   ' A new About control is enough: setting its log level combo's value writes the
                   ' level both into the application's settings and into the logging.
                   Dim About As New myAppSettings.About_PropertyControl
                   About.ComboBoxLogLevel.SelectedValue = TraceLevel.Warning
                   Return True
               End Function)
        Assert.Equal(TraceLevel.Warning, TS_AgentPanel.My.MySettings.Default.LogLevel)
        Assert.Equal(TraceLevel.Warning, SyteTra.Logging.LogLevel)
    End Sub

    <Fact>
    Public Sub EditHelp_OnTheCommandLine_F1InAWindowOpensTheHelpMappingEditor()
        Dim Opened As String = Nothing
        InTheSettings(Sub(FS)
                          ' OnKeyDown is protected on Control, so it is fetched from that type. F1
                          ' opens the help mapping editor because the fixture started the program
                          ' with EDITHELP=1.
                          GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(FS, {New KeyEventArgs(Keys.F1)})
                          Dim Editor = Application.OpenForms.OfType(Of SyteTra.Form_EditHelpMapping).FirstOrDefault
                          If Editor IsNot Nothing Then
                              Opened = Editor.Name
                              ' Closed here, before the settings dialog is cancelled.
                              Editor.Close()
                          End If
                      End Sub)
        Assert.Equal("Form_EditHelpMapping", Opened)
    End Sub

    <Fact>
    Public Sub SecondStart_WithoutArguments_BringsTheAgentWindowForward()
        Dim Shown = F.OnUI(Function()
                               Form_Main_AgentPanel.DefaultFormMain.Hide()
                               ' No arguments, and True asks to bring the running instance to the
                               ' foreground.
                               Dim e As New ApplicationServices.StartupNextInstanceEventArgs(New ObjectModel.ReadOnlyCollection(Of String)(New List(Of String)), True)
                               ' The window was hidden first, so Visible afterwards shows that the
                               ' handler brought it back.
                               CallPrivate(F.App, "MyApplication_StartupNextInstance", F.App, e)
                               Return Form_Main_AgentPanel.DefaultFormMain.Visible
                           End Function)
        Assert.True(Shown)
    End Sub
    <Fact>
    Public Sub LogOnDialog_RefusesAWrongPassword_ThenLogsOn()
        Dim ErrorShown As String = Nothing
        Dim LoggedOn = F.OnUI(Function()
                                  ' A handler with a TCP client of its own. AutoLogOn is off, so
                                  ' the logon runs through the dialog.
                                  Dim H As New TCP_Handler(New SyteTra.TCP.TCP_Client())
                                  H.RTS.AutoLogOn = False
                                  H.Client.ConnectTCPClient("127.0.0.1", PanelFixture.Port, 10000, 20000, True)
                                  Dim Round = 0
                                  ' The dialog is answered by a timer on the same UI thread,
                                  ' ticking every 300 ms while Show_Form runs.
                                  Dim T As New Timer With {.Interval = 300}
                                  AddHandler T.Tick, Sub()
                                                         Dim Dlg = Application.OpenForms.OfType(Of Form_Login_TCP).FirstOrDefault
                                                         If Dlg Is Nothing Then Return
                                                         ' Text boxes in the dialog's control order, user
                                                         ' name first and password second; the last label
                                                         ' holds the error.
                                                         Dim Boxes = Dlg.Controls.OfType(Of TextBox).ToList
                                                         Dim ErrorLabel = Dlg.Controls.OfType(Of Label).Last
                                                         ' Round 0 fills in the wrong password and submits.
                                                         ' Later ticks return until the error label has text,
                                                         ' then note it, enter the right password, stop the
                                                         ' timer and submit once more.
                                                         If Round = 0 Then
                                                             Boxes(0).Text = "agent1"
                                                             Boxes(1).Text = "wrong"
                                                         ElseIf ErrorLabel.Text = "" Then
                                                             Return
                                                         Else
                                                             ErrorShown = ErrorLabel.Text
                                                             Boxes(1).Text = "secret"
                                                             T.Stop()
                                                         End If
                                                         Round += 1
                                                         Dlg.AcceptButton.PerformClick()
                                                     End Sub
                                  T.Start()
                                  Dim Result = Form_Login_TCP.Show_Form(H.RTS, "127.0.0.1", PanelFixture.Port, "", "", "", 1, False, True, Nothing)
                                  ' True only when the dialog succeeded and the connection is
                                  ' open.
                                  Result = Result AndAlso H.RTS.Connected
                                  H.Dispose()
                                  Return Result
                              End Function)
        Assert.Contains("falsch", ErrorShown)
        Assert.True(LoggedOn)
    End Sub

    Private Shared Function XDoTool(ByVal Args As String) As String
        ' Standard output is read to its end before WaitForExit, so a full pipe cannot block the
        ' child while the test waits for it.
        Using P = Process.Start(New ProcessStartInfo("xdotool", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim Output = P.StandardOutput.ReadToEnd
            P.WaitForExit()
            Return Output.Trim
        End Using
    End Function

    ''' <summary>The command lines of the running processes, by process id.</summary>
    Private Shared Function CommandLines() As Dictionary(Of Integer, String)
        Dim Result As New Dictionary(Of Integer, String)
        ' Each numeric folder in /proc is a process. Its cmdline holds the arguments separated by
        ' NUL characters; the trailing one is trimmed and the rest become spaces, so mono, a.exe
        ' and X become "mono a.exe X".
        For Each D In Directory.GetDirectories("/proc").Where(Function(x) IsNumeric(Path.GetFileName(x)))
            ' A process that ends during the scan has no readable folder any more and is skipped.
            Try
                Result(CInt(Path.GetFileName(D))) = File.ReadAllText(Path.Combine(D, "cmdline")).TrimEnd(ChrW(0)).Replace(ChrW(0), " ")
            Catch ex As Exception
            End Try
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Installs a copy of the program (the test's output: the panel, its libraries, 010's
    ''' ElevationHelper, the stand-ins) in a folder of its own below Work, as 011's setup and updater
    ''' write into the program's folder. Returns the program folder.
    ''' </summary>
    Private Shared Function InstallProgram(ByVal Work As String) As String
        Dim Program = Path.Combine(Work, "program")
        Directory.CreateDirectory(Program)
        ' Only the files directly in the test's output folder are copied, not its subfolders.
        For Each Name In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(Name, Path.Combine(Program, Path.GetFileName(Name)))
        Next
        Return Program
    End Function

    Private Shared Function RunProgram(ByVal Program As String, ByVal Args As String) As Process
        ' The exe path is quoted because the temp folder may contain spaces; the working folder is
        ' the program folder.
        Return Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Program, "TS-AgentPanel.exe") & """ " & Args) With {.UseShellExecute = False, .WorkingDirectory = Program})
    End Function

    ''' <summary>Ends what a test started from Work and removes Work with the user settings saved for it.</summary>
    Private Shared Sub Uninstall(ByVal Work As String)
        ' Kills every process whose command line mentions the work folder, including ones the
        ' program started itself. Failures, such as a process that is already gone, are ignored.
        For Each Started In CommandLines.Where(Function(c) c.Value.Contains(Work))
            Try
                Process.GetProcessById(Started.Key).Kill()
            Catch ex As Exception
            End Try
        Next
        ' Gives the killed processes half a second before their folder is deleted.
        Threading.Thread.Sleep(500)
        Directory.Delete(Work, True)
        ' Settings saved under the local application data folder are removed only when their
        ' user.config mentions this work folder.
        Dim Saved = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TS-AgentPanel")
        For Each UserConfig In If(Directory.Exists(Saved), Directory.GetFiles(Saved, "user.config", SearchOption.AllDirectories), {})
            If File.ReadAllText(UserConfig).Contains(Work) Then Directory.Delete(Path.GetDirectoryName(UserConfig), True)
        Next
    End Sub

    <Fact>
    Public Sub Program_TcpServerSetup_WritesTheServerAndPortTheAgentTypesIntoTheConfig()
        ' A fresh folder per test, named by a GUID without hyphens.
        Dim Work = Path.Combine(Path.GetTempPath, "TSAP_" & Guid.NewGuid.ToString("N"))
        Try
            Dim Program = InstallProgram(Work)
            Dim Config = Path.Combine(Program, "TS-AgentPanel.exe.config")
            File.WriteAllText(Config, File.ReadAllText(Config).Replace("<value>127.0.0.1</value>", "<value>tsserver</value>"))
            Dim Setup = RunProgram(Program, "TCPSERVERSETUP")
            ' Waits for a window titled exactly TCPServerSetup; the anchors keep other titles from
            ' matching.
            Assert.True(PanelFixture.WaitFor(Function() XDoTool("search --name ^TCPServerSetup$") <> ""))
            ' Selects the server box and types the address, tabs to the port box, selects it and
            ' types the port, then confirms with Return.
            For Each Keys In {"key ctrl+a", "type 127.0.0.1", "key Tab", "key ctrl+a", "type 8998", "key Return"}
                XDoTool(Keys)
            Next
            Assert.True(Setup.WaitForExit(20000))
            ' The entries under applicationSettings, keyed by their name attribute.
            Dim Settings = XDocument.Load(Config).Descendants("applicationSettings").Descendants("setting").ToDictionary(Function(x) x.Attribute("name").Value, Function(x) x.Value)
            Assert.Equal("127.0.0.1", Settings("ServerName"))
            Assert.Equal("8998", Settings("ServerPort"))
        Finally
            Uninstall(Work)
        End Try
    End Sub

    ''' <summary>
    ''' The server hands the agent an update folder: the panel, a copy of the program as its own
    ''' process, takes it into its settings, updates itself with 011's updater, starts 010's
    ''' ElevationHelper to restart it and closes, updating again at its exit; ElevationHelper then
    ''' starts it again, and its start updates once more.
    ''' </summary>
    <Fact>
    Public Sub Program_UpdatesFromTheServersFolderAtTheStartAndAtTheExit_ElevationHelperRestartsIt()
        Dim Work = Path.Combine(Path.GetTempPath, "TSAP_" & Guid.NewGuid.ToString("N"))
        Dim Update = Path.Combine(Work, "update"), Data = Path.Combine(Work, "data")
        Dim Bin = AppDomain.CurrentDomain.BaseDirectory
        Dim ServerOutput As New Text.StringBuilder
        Try
            Dim Program = InstallProgram(Work)
            Dim Config = Path.Combine(Program, "TS-AgentPanel.exe.config")
            ' The installed copy connects on port 8998, where this test starts a server of its
            ' own, apart from the fixture's.
            File.WriteAllText(Config, File.ReadAllText(Config).Replace("<value>8999</value>", "<value>8998</value>"))
            For Each Name In Directory.GetFiles(Path.Combine(Bin, "data"), "*", SearchOption.AllDirectories)
                ' The path relative to the data folder: Substring drops the folder and its
                ' separator.
                Dim Target = Path.Combine(Data, Name.Substring(Path.Combine(Bin, "data").Length + 1))
                Directory.CreateDirectory(Path.GetDirectoryName(Target))
                File.Copy(Name, Target)
            Next
            Dim Agent = Path.Combine(Data, "agents", "agent1.xml")
            ' The update settings are inserted into agent1's file just before its
            ' MainConnectionString element.
            File.WriteAllText(Agent, File.ReadAllText(Agent).Replace("<MainConnectionString>", "<UpdatePath>" & Update & "</UpdatePath><UpdateServer>127.0.0.1</UpdateServer><AutoUpdate>true</AutoUpdate><MainConnectionString>"))
            Directory.CreateDirectory(Update)
            ' The update folder gets the config plus a marker comment, and the file is dated five
            ' minutes ahead of the installed one.
            File.WriteAllText(Path.Combine(Update, "TS-AgentPanel.exe.config"), File.ReadAllText(Config) & "<!-- Update 2 -->")
            File.SetLastWriteTime(Path.Combine(Update, "TS-AgentPanel.exe.config"), Now.AddMinutes(5))
            Dim Server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" 8998 ""{1}""", Path.Combine(Bin, "TSServer.exe"), Data)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Output arrives on another thread, so the appends and the later read share a lock.
            AddHandler Server.OutputDataReceived, Sub(s, e)
                                                      SyncLock ServerOutput
                                                          ServerOutput.AppendLine(e.Data)
                                                      End SyncLock
                                                  End Sub
            Server.BeginOutputReadLine()
            ' Gives the server time to start listening.
            Threading.Thread.Sleep(1500)

            Dim Panel = RunProgram(Program, "UN=agent1 PW=secret")
            ' The marker in the installed config shows that the update at the start took place.
            Assert.True(PanelFixture.WaitFor(Function() File.ReadAllText(Config).Contains("Update 2"), 40))
            ' A file added only after the start, to be picked up at the exit.
            File.WriteAllText(Path.Combine(Update, "Hinweis.txt"), "Neue Version")
            ' The restart helper's command line ends with RestartProcess and the panel's process
            ' id.
            Assert.True(PanelFixture.WaitFor(Function() CommandLines.Values.Any(Function(c) c.EndsWith("ElevationHelper.exe RestartProcess " & Panel.Id)), 20))
            Assert.True(Panel.WaitForExit(40000))
            ' The file added after the start was copied at the exit.
            Assert.True(File.Exists(Path.Combine(Program, "Hinweis.txt")))
            SyncLock ServerOutput
                ' The server's output records agent1's SetConfig call.
                Assert.Contains("--> agent1: RTS.SetConfig", ServerOutput.ToString)
            End SyncLock
            ' What the folder gets now arrives with the updater of the program's next start.
            File.WriteAllText(Path.Combine(Update, "Liesmich.txt"), "Neu beim Start")
            ' The restarted program is not a child of the test, so it is found by its command
            ' line, and Uninstall ends it later.
            Assert.True(PanelFixture.WaitFor(Function() CommandLines.Values.Any(Function(c) c.EndsWith(Path.Combine(Program, "TS-AgentPanel.exe"))), 20))
            Assert.True(PanelFixture.WaitFor(Function() File.Exists(Path.Combine(Program, "Liesmich.txt")), 20))
        Finally
            Uninstall(Work)
        End Try
    End Sub

    ''' <summary>The tray menu's exit, run last: the program ends.</summary>
    <Fact>
    Public Sub Exit_TrayMenu_VetoedDuringACall_ThenRunsTheShutdownEventEndsAndSavesTheSettings()
        Dim Tray = Form_Main_AgentPanel.SharedInstance
        ' Clicks the tray's exit item; it is passed to an Invoke call, so the click runs on the UI
        ' thread.
        Dim Beenden = Function()
                          Tray.BeendenToolStripMenuItem.PerformClick()
                          Return True
                      End Function
        Assert.True(Until(Function() CTI IsNot Nothing AndAlso CTI.IsLineOpen))
        ' Offers an incoming call on the line, so the exit comes during a call.
        F.OnUI(Function() tapistub_offer("0301234567", ""))
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing))

        Dim Asked As Boolean
        ' The question is a form with Main's title that is not Main itself. Answering No keeps the
        ' program running.
        AnswerWhenOpen(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x IsNot Main AndAlso x.Text = Main.Text),
                       Sub(Box)
                           Asked = True
                           Box.DialogResult = DialogResult.No
                       End Sub)
        F.OnUI(Beenden)
        Assert.True(Asked)
        Assert.False(Tray.IsDisposed)
        ' The agent's action for the exit ran all the same: presence Offline at the server.
        Assert.True(Until(Function() F.App.RTS_Client.PresenceInfo.State = "Offline"))

        F.OnUI(Function()
                   Main.ToolStripButton_HangUp.PerformClick()
                   Return True
               End Function)
        Assert.True(Until(Function() CTI.ActiveCall Is Nothing))
        ' A value below 100000 that differs between runs, so an older saved value cannot pass the
        ' check.
        Dim Mark = CInt(Now.Ticks Mod 100000)
        TS_AgentPanel.My.MySettings.Default.last_selected_queue = Mark
        ' Invoked through Main, because this exit disposes the tray form and the fixture's OnUI
        ' invokes through the tray.
        Main.Invoke(Beenden)
        Assert.True(Tray.IsDisposed)

        ' Runs the application's OnShutdown; the fixture remembers this, so its Dispose does not
        ' repeat it.
        F.ShutDown()
        ' The shutdown ran to its end: TAPI is shut down, so its handler threads let the process end.
        Assert.False(CTI.IsInitialised)
        Assert.False(CBool(Main.Invoke(Function() F.App.RTS_Client.Connected)))
        ' A new settings object reads what was saved, so an equal value shows that the exit saved
        ' the settings.
        Assert.Equal(Mark, New TS_AgentPanel.My.MySettings().last_selected_queue)
    End Sub
End Class
