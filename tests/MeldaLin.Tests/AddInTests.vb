Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

''' <summary>The add-in as Outlook loads it through Connect: its bar, its delayed start and its calls to the main program.</summary>
Public Class AddInTests
    ''' <summary>
    ''' Captions of the visible buttons once the add-in has started, in bar order; both
    ''' started-state checks compare the whole bar against this list.
    ''' </summary>
    Private Shared ReadOnly FullBar As String() = {".NET Ansicht:", "&Woche", "&Tag", "ESTree", "Neu:", "Neue Aufgabe", "Neue Wiedervorlage", "Neuer Termin", "?"}

    Private Shared Function OpenExplorer(app As Outlook.Application) As Outlook.Explorer
        ' Opens a new explorer window on the default contacts folder, so the test decides which
        ' windows exist before and after the add-in connects.
        Return app.Explorers.Add(app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts))
    End Function

    Private Shared Function Buttons(explorer As Outlook.Explorer) As List(Of CommandBarButton)
        ' Hidden controls are dropped, so the list holds what the user sees; the bar is looked up
        ' by its name, and a missing bar makes the indexer fail.
        Return explorer.CommandBars("EldeTia").Controls.OfType(Of CommandBarButton).Where(Function(b) b.Visible).ToList()
    End Function

    Private Shared Function Load(app As Outlook.Application) As Connect
        ' The active flag is shared, not per instance, so it is cleared first; otherwise an
        ' earlier test could leave the add-in already started.
        OutAddIn.AddInActive = False
        Dim addIn As New Connect
        ' Connecting in startup mode creates the bars and arms the start timer that the assertions
        ' below check.
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        Return addIn
    End Function

    <Fact>
    Public Sub EachExplorerGetsTheBarWhoseButtonCancelsOrStartsTheAddIn()
        ' With no StartDelay value the timer falls back to 10000 ms.
        SetRegistry("StartDelay", Nothing)
        Dim app As New Outlook.Application
        ' This explorer exists before the add-in connects, so the bar must also be added to
        ' windows that are already open.
        Dim first = OpenExplorer(app)
        Dim addIn = Load(app)
        Try
            Dim button = Buttons(first).Single()
            Assert.Equal({"TS-EasySuccess abbrechen", "STOP"}, {button.Caption, button.Parameter})
            Assert.True(OutAddIn.TimerStart.Enabled)
            Assert.Equal(10000.0, OutAddIn.TimerStart.Interval)

            ' The first press stops the pending start and turns the button into a start button;
            ' the second press starts the add-in at once, without the timer.
            button.Execute()
            Assert.Equal({"EasySucces starten", "START"}, {button.Caption, button.Parameter})
            Assert.False(OutAddIn.TimerStart.Enabled)
            Assert.False(OutAddIn.AddInActive)

            button.Execute()
            Assert.True(OutAddIn.AddInActive)
            Assert.Equal(FullBar, Buttons(first).Select(Function(b) b.Caption))
            ' A window opened after the start gets the full bar too.
            Assert.Equal(FullBar, Buttons(OpenExplorer(app)).Select(Function(b) b.Caption))
        Finally
            ' Disconnecting in Finally lets the next test connect afresh even when an assertion
            ' failed.
            addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TheAddInStartsAfterTheDelayInTheRegistry()
        ' The value is in seconds: "1" gives an interval of 1000 ms.
        SetRegistry("StartDelay", "1")
        Dim app As New Outlook.Application
        Dim explorer = OpenExplorer(app)
        Dim addIn = Load(app)
        Try
            Assert.Equal(1000.0, OutAddIn.TimerStart.Interval)
            Assert.False(OutAddIn.AddInActive)
            ' Here the timer, not a button, activates the add-in, within five seconds.
            Assert.True(WaitFor(Function() OutAddIn.AddInActive, 5))
            Assert.Equal(FullBar, Buttons(explorer).Select(Function(b) b.Caption))
        Finally
            addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
            SetRegistry("StartDelay", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub AppointmentsReachTheMainProgramOnItsCommandLine()
        Dim dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim exe = Path.Combine(dir, "TS_EasySuccess.exe")
        ' The file is a shell script that appends every argument on its own line to args.txt, so
        ' the command line the add-in builds can be read back.
        File.WriteAllText(exe, "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" >> """ & dir & "/args.txt""" & vbLf)
        Process.Start("chmod", "+x """ & exe & """").WaitForExit()
        ' The Path value tells the add-in which folder holds the main program.
        SetRegistry("Path", dir)
        Try
            OutAddIn.AddInActive = True
            Dim addIn As New OutAddIn
            addIn.ShowAppointment("Meier", "15.12.2026", "16.12.2026 10:00", "Rueckruf ""dringend""")
            Dim args = Path.Combine(dir, "args.txt")
            ' Six lines: "AddIn", the method name and its four arguments; the embedded quotes must
            ' arrive inside one argument.
            Assert.True(WaitFor(Function() File.Exists(args) AndAlso File.ReadAllLines(args).Length = 6))
            addIn.CreateAppointment(7, "K-100", "E\1\")
            ' The second call adds five lines, giving eleven.
            Assert.True(WaitFor(Function() File.ReadAllLines(args).Length = 11))
            Assert.Equal({"AddIn", "ShowAppointment", "Meier", "15.12.2026", "16.12.2026 10:00", "Rueckruf ""dringend""",
                          "AddIn", "CreateAppointment", "7", "K-100", "E\1\"}, File.ReadAllLines(args))
        Finally
            SetRegistry("Path", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TheNineUndefinedEntryPointsSaySo()
        Dim addIn As New OutAddIn
        ' Each call opens a message box naming its entry point; AnswerDialogs closes them and
        ' returns their texts in call order.
        Dim shown = AnswerDialogs(Sub()
                                      addIn.showAbout()
                                      addIn.SaveESContact(Nothing)
                                      addIn.UpdateESContact(Nothing)
                                      addIn.AddPartner(Nothing)
                                      addIn.ShowPartner(Nothing)
                                      addIn.showTerminPicker(Nothing, "", "")
                                      addIn.showSelectTeam(Nothing, "", False)
                                      addIn.ShowSelectContact(Nothing)
                                      addIn.UdateESTermin(Nothing, Nothing)
                                  End Sub)
        Assert.Equal({"showAbout", "SaveESContact", "UpdateESContact", "AddPartner", "ShowPartner", "showTerminPicker", "showSelectTeam", "ShowSelectContact", "UdateESTermin"}.Select(Function(n) "Funktion >" & n & "< nicht definiert!"), shown)
    End Sub
End Class
