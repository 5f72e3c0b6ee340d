Imports System.Reflection
Imports TS_AgentPanel
Imports Xunit.Abstractions
Imports Xunit.Sdk
Imports TS_CC_ADM

''' <summary>
''' Starts the TS server stand-in and the panel as its start does (My.Application's Startup with
''' EDITHELP=1, then the tray form whose Load connects and logs on with LogonType 3), on a UI thread
''' of its own, pointed at the stand-in's port. It logs on with a wrong password first, then with
''' the right one. At the end the program shuts down, as after its tray menu's exit.
''' </summary>
Public Class PanelFixture
    Implements IDisposable

    Public Const Port As Integer = 18999
    Public Server As Process
    Friend App As TS_AgentPanel.My.MyApplication
    Public ErrorShown As String
    Public WindowShown As Boolean
    Private UI As Threading.Thread

    Public Sub New()
        Dim Dir = AppDomain.CurrentDomain.BaseDirectory
        Server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(Dir, "TSServer.exe"), Port, Path.Combine(Dir, "data"))) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        Server.BeginOutputReadLine()
        WaitFor(Function()
                    Try
                        Using C As New Net.Sockets.TcpClient("127.0.0.1", Port)
                            Return True
                        End Using
                    Catch ex As Exception
                        Return False
                    End Try
                End Function)

        Dim Ready As New Threading.ManualResetEvent(False)
        UI = New Threading.Thread(Sub()
                                      App = TS_AgentPanel.My.MyProject.Application
                                      Dim Args As New ApplicationServices.StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({"EDITHELP=1"}))
                                      App.GetType.GetMethod("MyApplication_Startup", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(App, {App, Args})
                                      SyteTra.Logging.LogWriter.DisablePopUpWarnings = True
                                      DB.Global_Settings._Setting.TS_CCO_Name = "127.0.0.1"
                                      DB.Global_Settings._Setting.TS_CCO_Port = Port
                                      App.RTS_Client.UserName = "agent1"
                                      App.RTS_Client.Password = "wrong"
                                      Dim Tray = Form_Main_AgentPanel.SharedInstance
                                      Ready.Set()
                                      Application.Run()
                                  End Sub)
        UI.SetApartmentState(Threading.ApartmentState.STA)
        UI.IsBackground = True
        UI.Start()
        Ready.WaitOne()

        WaitFor(Function() OnUI(Function() Form_Main_AgentPanel.DefaultFormMain.Label1.Text) <> "")
        ErrorShown = OnUI(Function() Form_Main_AgentPanel.DefaultFormMain.Label1.Text)
        OnUI(Function()
                 App.RTS_Client.Password = "secret"
                 Return App.RTS_Client.LogOn()
             End Function)
        WaitFor(Function() OnUI(Function() Form_Main_AgentPanel.DefaultFormMain.Visible))
        WindowShown = OnUI(Function() Form_Main_AgentPanel.DefaultFormMain.Visible)
    End Sub

    ''' <summary>Runs F on the panel's UI thread.</summary>
    Public Function OnUI(Of T)(ByVal F As Func(Of T)) As T
        Return CType(Form_Main_AgentPanel.SharedInstance.Invoke(F), T)
    End Function

    Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 15) As Boolean
        Dim Until = Now.AddSeconds(Seconds)
        Do Until Now > Until
            If Condition() Then Return True
            Threading.Thread.Sleep(100)
        Loop
        Return False
    End Function

    ''' <summary>Ends the program as WindowsFormsApplicationBase does once its main form has closed.</summary>
    Public Sub ShutDown()
        If ShutDownDone Then Exit Sub
        ShutDownDone = True
        Form_Main_AgentPanel.DefaultFormMain.Invoke(Sub() App.GetType.GetMethod("OnShutdown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(App, Nothing))
    End Sub
    Private ShutDownDone As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ShutDown()
        Catch ex As Exception
        End Try
        If Not Server.HasExited Then Server.Kill()
    End Sub
End Class

''' <summary>Runs the program's exit (the tests named Exit_...) after the other tests of the class.</summary>
Public Class ExitLast
    Implements ITestCaseOrderer

    Public Function OrderTestCases(Of T As ITestCase)(ByVal TestCases As IEnumerable(Of T)) As IEnumerable(Of T) Implements ITestCaseOrderer.OrderTestCases
        Return TestCases.OrderBy(Function(c) c.TestMethod.Method.Name.StartsWith("Exit_"))
    End Function
End Class
