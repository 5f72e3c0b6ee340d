Imports System.Reflection
Imports TS_AgentPanel
Imports TS_CC_ADM

''' <summary>The jobs of the panel's start, run through its own classes against the server stand-in.</summary>
Public Class PanelTests
    Implements IClassFixture(Of PanelFixture)

    Private ReadOnly F As PanelFixture

    Public Sub New(ByVal Fixture As PanelFixture)
        F = Fixture
    End Sub

    Private Shared Sub CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args As Object())
        Target.GetType.GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Target, Args)
    End Sub

    <Fact>
    Public Sub LogOn_WrongPasswordShowsTheError_RightOneShowsTheAgentWindow()
        Assert.Contains("falsch", F.ErrorShown)
        Assert.True(F.WindowShown)
        Assert.Equal("201", F.OnUI(Function() F.App.RTS_Client.RTS_Client_Config.User.AgentID))
        Assert.True(F.OnUI(Function() F.App.RTS_Client.Connected))
    End Sub

    <Fact>
    Public Sub TrayMenu_AlwaysOnTop_Monitor_FullScreen_AndPresenceAtTheServer()
        Dim Tray = Form_Main_AgentPanel.SharedInstance
        Dim Modified = F.OnUI(Function()
                                  Tray.ImmerImVordergundToolStripMenuItem.PerformClick()
                                  Tray.Monitor_Show_ToolStripMenuItem.PerformClick()
                                  Return F.App.RTS_Client.RTS_Client_Config.UserSetting.Modified
                              End Function)
        Assert.True(Modified)
        Assert.True(F.OnUI(Function() Form_Main_AgentPanel.DefaultFormMain.TopMost))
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
                   CallPrivate(Tray, "MAIN_ContextMenuStrip_Opening", Tray.MAIN_ContextMenuStrip, New ComponentModel.CancelEventArgs)
                   Tray.MAIN_ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Busy").PerformClick()
                   Return True
               End Function)
        Assert.False(F.OnUI(Function() WF.Server.RTS.FormFullScreen.CanClose))
        Assert.True(PanelFixture.WaitFor(Function() F.OnUI(Function() F.App.RTS_Client.PresenceInfo.State) = "Busy"))
    End Sub

    <Fact>
    Public Sub Settings_ShowsTheUserSettingsAndAbout_AboutSavesTheLogLevel()
        Dim Nodes As New List(Of String)
        F.OnUI(Function()
                   Dim T As New Timer With {.Interval = 500}
                   AddHandler T.Tick, Sub()
                                          T.Stop()
                                          Dim FS = Application.OpenForms.OfType(Of FormSettings).First
                                          Nodes.AddRange(FS.UserSettings_TS_TreePropertyControl.TS_TreeView1.AllNodes.Select(Function(n) n.Text))
                                          FS.DialogResult = DialogResult.Cancel
                                      End Sub
                   T.Start()
                   F.App.ShowSettings()
                   Return True
               End Function)
        Assert.Contains("Über CYSAREX-AgentPanel", Nodes)
        Assert.Contains("Eigene Einstellungen", Nodes)

        F.OnUI(Function()
                   Dim About As New myAppSettings.About_PropertyControl
                   About.ComboBoxLogLevel.SelectedValue = TraceLevel.Warning
                   Return True
               End Function)
        Assert.Equal(TraceLevel.Warning, TS_AgentPanel.My.MySettings.Default.LogLevel)
        Assert.Equal(TraceLevel.Warning, SyteTra.Logging.LogLevel)
    End Sub

    <Fact>
    Public Sub SecondStart_WithoutArguments_BringsTheAgentWindowForward()
        Dim Shown = F.OnUI(Function()
                               Form_Main_AgentPanel.DefaultFormMain.Hide()
                               Dim e As New ApplicationServices.StartupNextInstanceEventArgs(New ObjectModel.ReadOnlyCollection(Of String)(New List(Of String)), True)
                               CallPrivate(F.App, "MyApplication_StartupNextInstance", F.App, e)
                               Return Form_Main_AgentPanel.DefaultFormMain.Visible
                           End Function)
        Assert.True(Shown)
    End Sub
    <Fact>
    Public Sub LogOnDialog_RefusesAWrongPassword_ThenLogsOn()
        Dim ErrorShown As String = Nothing
        Dim LoggedOn = F.OnUI(Function()
                                  Dim H As New TCP_Handler(New SyteTra.TCP.TCP_Client())
                                  H.RTS.AutoLogOn = False
                                  H.Client.ConnectTCPClient("127.0.0.1", PanelFixture.Port, 10000, 20000, True)
                                  Dim Round = 0
                                  Dim T As New Timer With {.Interval = 300}
                                  AddHandler T.Tick, Sub()
                                                         Dim Dlg = Application.OpenForms.OfType(Of Form_Login_TCP).FirstOrDefault
                                                         If Dlg Is Nothing Then Return
                                                         Dim Boxes = Dlg.Controls.OfType(Of TextBox).ToList
                                                         Dim ErrorLabel = Dlg.Controls.OfType(Of Label).Last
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
                                  Result = Result AndAlso H.RTS.Connected
                                  H.Dispose()
                                  Return Result
                              End Function)
        Assert.Contains("falsch", ErrorShown)
        Assert.True(LoggedOn)
    End Sub
End Class
