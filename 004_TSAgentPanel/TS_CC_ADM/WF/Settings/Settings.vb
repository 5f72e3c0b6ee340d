Imports SyteTra
Imports System.Xml.Serialization

Namespace WF.Settings

    ''' <summary>The agent's hotkeys: ID 1 answers or dials.</summary>
    Public Class HotKeyGroup
        Public Property HotKeys As New List(Of HotKey)
    End Class

    Public Class HotKey
        Public Property ID As Integer
        ''' <summary>Modifiers in bits 8-15 and the key in bits 0-7, as 011's HotKeys.RegisterHotKey takes it.</summary>
        Public Property KeyCode As Integer
        ''' <summary>Dial the number on the clipboard at once instead of opening the make-call form.</summary>
        Public Property DialDirect As Boolean
    End Class

    ''' <summary>Registers the agent's hotkeys with 011's HotKeys and passes their presses on.</summary>
    Public Class HotKeyGroup_Function
        Implements IDisposable

        Public Shared HotKeyHandler As HotKeyGroup_Function
        Public Event KeyPressed(ByVal sender As Object, ByVal e As HotKeys.KeyPressedEvenArgs)

        Private WithEvents _HotKeys As HotKeys
        Private _Group As HotKeyGroup

        Public Sub StartHotkeys(ByVal Group As HotKeyGroup)
            _Group = Group
            If _HotKeys Is Nothing Then _HotKeys = New HotKeys
            For Each K In Group.HotKeys
                _HotKeys.RegisterHotKey(K.ID, K.KeyCode)
            Next
        End Sub

        Public Sub StopHotKeys()
            If _HotKeys Is Nothing OrElse _Group Is Nothing Then Exit Sub
            For Each K In _Group.HotKeys
                _HotKeys.RegisterHotKey(K.ID, 0)
            Next
        End Sub

        ''' <summary>Passes a press on with the clipboard text as the number (Info).</summary>
        Friend Sub OnKeyPressed(ByVal sender As Object, ByVal e As HotKeys.KeyPressedEvenArgs) Handles _HotKeys.KeyPressed
            If _Group IsNot Nothing Then
                Dim K = _Group.HotKeys.FirstOrDefault(Function(x) x.ID = e.ID)
                If K IsNot Nothing Then e.Handled = K.DialDirect
            End If
            Try
                If Clipboard.ContainsText Then e.Info = Clipboard.GetText.Trim
            Catch ex As Exception
            End Try
            RaiseEvent KeyPressed(Me, e)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopHotKeys()
            If _HotKeys IsNot Nothing Then _HotKeys.Dispose()
            _HotKeys = Nothing
        End Sub
    End Class

    ''' <summary>The agent's view configuration: the form table group and the code functions.</summary>
    Public Class Konfig
        Public FormTableGroup As New FormTableGroup
        Public FunctionGroups As New List(Of CodeFunctions.FunctionGroup)
    End Class

    Public Class FormTableGroup
        Public DB_Key As String = ""
        ''' <summary>Made once by Create; holds the group's views.</summary>
        <XmlIgnore()> Public TabGroubHandler As Dictionary(Of String, Object)

        Public Sub Create(ByVal DB_Key As String, ByVal Root_Key As String)
            TabGroubHandler = New Dictionary(Of String, Object)
            TabGroubHandler(Root_Key) = Me
        End Sub
    End Class

End Namespace

Namespace WF.CodeFunctions

    Public Class FunctionGroup
        Public Enum FunctionTypes
            CodeFunction
        End Enum

        Public Name As String = ""
        Public FunctionType As FunctionTypes
        Public InternalFunctionName As String = ""

        ''' <summary>Carries out the function: CREATE_MONITOR opens the monitor.</summary>
        Public Function Execute(ByVal Group As Settings.FormTableGroup, ByVal Visible As Boolean, ByVal Activate As Boolean, ByVal Value As Object, ByVal Wait As Boolean) As Object
            Logging.TraceInformation("FunctionGroup.Execute " & Name & " " & InternalFunctionName)
            If InternalFunctionName.ToUpper = "CREATE_MONITOR" AndAlso Visible Then
                Server.RTS.FormMonitor.ShowMonitor(Nothing, TCP_Agent_Sender.TCP.RTS.RTS_Client_Config)
            End If
            Return Nothing
        End Function
    End Class

End Namespace
