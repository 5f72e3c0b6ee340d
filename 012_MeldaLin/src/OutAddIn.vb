' Exposes a COM-visible class whose methods either show a message box or launch an external
' TS_EasySuccess.exe with an "AddIn <command> <arguments>" command line. Startup runs in stages.
' StartDelayed arms TimerStart, and when it elapses, Start sets AddInActive and builds a bar in
' each explorer of Outlook_Explorer.ExplorerList. SendTOEaysSuccess does nothing until AddInActive
' is set, so ShowAppointment calls Start itself if the timer is still pending. The executable's
' folder and the start delay are both read from the same key under HKEY_LOCAL_MACHINE.
Imports Microsoft.Win32

<ComClass(OutAddIn.ClassId, OutAddIn.InterfaceId, OutAddIn.EventsId)> _
Public Class OutAddIn
    Public Const ClassId As String = "c33640ee-3d03-4c6f-beae-2adf5b9db45f"
    Public Const InterfaceId As String = "5827ba94-1740-4d3b-b0cc-def8a253b95d"
    Public Const EventsId As String = "f7cebd55-115c-46c9-a71c-475a6c6199f6"

    ''' <summary>
    ''' Every public instance method tests this for 0, and that branch is empty, so with the value 1
    ''' each method takes its Else branch; nothing shown changes it.
    ''' </summary>
    Private Shared ConnectionTyp As Integer = 1

    ''' <summary>
    ''' Reads the "StartDelay" value on each get and falls back to 10 when the key or value is
    ''' absent; the setter discards what it is given.
    ''' </summary>
    Public Shared Property StartDelay() As Integer
        Get
            Dim RegSuccessKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Eldetia GmbH\TS_EasySuccess")
            If RegSuccessKey IsNot Nothing Then
                ' Val parses the leading number of the stored text, so "15" gives 15 and
                ' non-numeric text gives 0; CInt then rounds any fraction.
                StartDelay = CInt(Val(RegSuccessKey.GetValue("StartDelay", 10)))
                RegSuccessKey.Close()
            Else
                StartDelay = 10
            End If
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' With ConnectionTyp at 1 this and the other "nicht definiert" methods only show a message
    ''' box, and any exception is caught so the COM caller sees no error.
    ''' </summary>
    Public Sub showAbout()
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >showAbout< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub SaveESContact(ByRef myItem As Object)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >SaveESContact< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub UpdateESContact(ByRef myItem As Object)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >UpdateESContact< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub AddPartner(ByRef myItem As Object)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >AddPartner< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ShowPartner(ByRef myItem As Object)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >ShowPartner< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub showTerminPicker(ByRef myItem As Object, _
                                ByRef ValueName As String, _
                                ByRef ControlName As String)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >showTerminPicker< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub showSelectTeam(ByRef mySubmit As Object, _
    ByRef FieldName As String, _
    ByRef AllowEmpty As Boolean)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >showSelectTeam< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ShowSelectContact(ByRef myItem As Object)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >ShowSelectContact< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub UdateESTermin(ByRef myItem As Object, ByRef DeleteOwner As Object)
        Try
            If ConnectionTyp = 0 Then
            Else
                MsgBox("Funktion >UdateESTermin< nicht definiert!")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The arguments are late-bound objects, so a Nothing argument makes ToString throw, which the
    ''' outer Try swallows before anything is sent.
    ''' </summary>
    Public Function ShowAppointment(ByVal CreatedBy, ByVal CreatedAt, ByVal StartDate, ByVal Subject) As Boolean
        Try
            If ConnectionTyp = 0 Then
            Else
                ' Starts the add-in at once if the delayed start is still pending, because
                ' otherwise SendTOEaysSuccess would drop the command while AddInActive is False.
                If TimerStart.Enabled Then Start()
                ' Each value is quoted separately and all are joined with spaces into Parameter1,
                ' so values that contain spaces stay one argument each.
                SendTOEaysSuccess("ShowAppointment", QuoteArgument(CreatedBy.ToString) & " " & QuoteArgument(CreatedAt.ToString) & " " & QuoteArgument(StartDate.ToString) & " " & QuoteArgument(Subject.ToString))
            End If
            Try
                Dim aCommandBar As Object
                aCommandBar = Connect.Outlook_Application.ActiveExplorer.CommandBars.Count
                aCommandBar = Connect.Outlook_Application.ActiveExplorer.CommandBars.Item("EldeTia")
            Catch EX As Exception

            End Try
        Catch ex As Exception
        End Try
    End Function
    Public Sub CreateAppointment(ByVal TableId As Integer, ByVal Customerid As String, ByVal EinzelaktNr As String)
        Try
            If ConnectionTyp = 0 Then
            Else
                ' For example, TableId 5, Customerid K1 and EinzelaktNr A7 produce the arguments
                ' "AddIn CreateAppointment "5" "K1" "A7"".
                SendTOEaysSuccess("CreateAppointment", QuoteArgument(TableId.ToString) & " " & QuoteArgument(Customerid.ToString) & " " & QuoteArgument(EinzelaktNr.ToString))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose()

    End Sub

    ''' <summary>
    ''' Quotes one argument by Windows command-line parsing rules: backslashes are doubled only when
    ''' a quote follows or the string ends. For example, a\"b becomes "a\\\"b" and C:\dir\ becomes
    ''' "C:\dir\\", while an empty value becomes "".
    ''' </summary>
    Private Shared Function QuoteArgument(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder("""")
        Dim backslashes As Integer = 0
        For Each c As Char In value
            If c = "\"c Then
                backslashes += 1
            ElseIf c = """"c Then
                sb.Append("\"c, backslashes * 2 + 1)
                sb.Append(c)
                backslashes = 0
            Else
                sb.Append("\"c, backslashes)
                sb.Append(c)
                backslashes = 0
            End If
        Next
        sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    Public Shared Sub StartDelayed(ByVal StartDelay As Integer)
        If StartDelay > 0 Then
            ' Assigning a new timer to the WithEvents field moves the Elapsed handler to it; a
            ' delay of zero or less leaves the disabled default timer in place.
            TimerStart = New System.Timers.Timer()
            ' The delay is in seconds: 10 gives 10000 ms.
            TimerStart.Interval = StartDelay * 1000
            TimerStart.Start()
        End If
    End Sub
    Public Shared WithEvents TimerStart As New System.Timers.Timer()
    ''' <summary>
    ''' System.Timers.Timer restarts by default, so stopping it here prevents a second Start; with
    ''' no synchronizing object set, this runs on a thread-pool thread.
    ''' </summary>
    Private Shared Sub TimerStart_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles TimerStart.Elapsed
        TimerStart.Stop()
        Start()
    End Sub
    Public Shared AddInActive As Boolean = False
    ''' <summary>
    ''' Stopping the timer first keeps a pending tick from running Start a second time after a
    ''' direct call.
    ''' </summary>
    Public Shared Sub Start()
        TimerStart.Stop()
        AddInActive = True

        For Each expl As Outlook_Explorer In Outlook_Explorer.ExplorerList
            expl.Create_TSBar()
        Next
    End Sub
    Private Shared WithEvents ep As New System.Diagnostics.Process
    ''' <summary>
    ''' Parameter2 is appended only when Parameter1 is non-empty; callers pass all their pre-quoted
    ''' arguments in Parameter1.
    ''' </summary>
    Public Shared Sub SendTOEaysSuccess(ByVal Command As String, Optional Parameter1 As String = "", Optional Parameter2 As String = "")
        If AddInActive Then
            Try
                Dim FuPath As String = ""
                Dim RegSuccessKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Eldetia GmbH\TS_EasySuccess")
                If RegSuccessKey IsNot Nothing Then
                    ' If the key is missing, FuPath stays empty and the executable is looked up as
                    ' \TS_EasySuccess.exe.
                    FuPath = RegSuccessKey.GetValue("Path", My.Application.Info.DirectoryPath).ToString
                    RegSuccessKey.Close()
                End If
                Dim ep_Parameter As String = "AddIn " & Command
                If Not Parameter1 Is Nothing AndAlso Parameter1 <> "" Then
                    ep_Parameter &= " " & Parameter1
                    If Not Parameter2 Is Nothing AndAlso Parameter2 <> "" Then
                        ep_Parameter &= " " & Parameter2
                    End If
                End If
                ' Disposing the previous Process only releases its handle and does not end the
                ' program it started.
                If ep IsNot Nothing Then ep.Dispose()
                ep = Process.Start(FuPath & "\TS_EasySuccess.exe", ep_Parameter)
            Catch ex As Exception

            End Try

        End If
    End Sub
    Private Shared Sub ep_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles ep.Exited
        Beep()

    End Sub

End Class
