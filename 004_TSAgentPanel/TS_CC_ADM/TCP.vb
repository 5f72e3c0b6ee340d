Imports SyteTra
Imports SyteTra.TCP

''' <summary>
''' Holds the program's one link to the TS server. The panel sets TCP at start.
''' </summary>
Public Class TCP_Agent_Sender
    ''' <summary>Commands of the dialog center (DC.*) are not carried out by the agent panel.</summary>
    Public Shared Ignore_DC_Commands As Boolean
    Public Shared TCP As TCP_Handler

    ''' <summary>Sends one command line to the server; False without a connection.</summary>
    Public Shared Function Send(ByVal Command As String) As Boolean
        Return TCP IsNot Nothing AndAlso TCP.RTS.Send(Command)
    End Function
End Class

''' <summary>
''' The interpreter class of the server link: TCP_Client hands each server message to it by name
''' ("HELLO", or "RTS.&lt;Message&gt; p1;p2" and "RTS.&lt;Message&gt; &lt;?xml ...&gt;" for RTS_Client).
''' </summary>
Public Class TCP_Handler
    Implements IDisposable

    Private WithEvents _Client As TCP_Client
    Private _RTS As WF.Server.RTS.RTS_Client

    Public Sub New(ByVal Client As TCP_Client)
        _Client = Client
        _Client.InterpreterClass = Me
        _RTS = New WF.Server.RTS.RTS_Client(Me)
    End Sub

    Public ReadOnly Property Client As TCP_Client
        Get
            Return _Client
        End Get
    End Property

    Public ReadOnly Property RTS As WF.Server.RTS.RTS_Client
        Get
            Return _RTS
        End Get
    End Property

    ''' <summary>Keep-alive of the server.</summary>
    Public Function HELLO(ByVal Sender As Object) As String
        Return "ImHERE"
    End Function

    ''' <summary>The server's answer to the client's HELLO.</summary>
    Public Sub ImHERE(ByVal Sender As Object)
    End Sub

    Private Sub _Client_Connected(ByVal sender As TCP_Client) Handles _Client.Connected
        ' Server messages are carried out on the thread of the first form, as the panel's handlers
        ' touch its windows.
        If _Client.Form Is Nothing AndAlso Application.OpenForms.Count > 0 Then
            _Client.Form = Application.OpenForms(0)
        End If
        _RTS.OnConnected()
    End Sub

    Private Sub _Client_Disconnected(ByVal sender As TCP_Client) Handles _Client.Disconnected
        _RTS.OnDisconnected()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Client IsNot Nothing Then
            _Client.Dispose()
        End If
    End Sub
End Class

Friend Module Xml_Helper
    Friend Function FromXml(Of T)(ByVal Xml As String) As T
        Dim S As New System.Xml.Serialization.XmlSerializer(GetType(T))
        Using R As New IO.StringReader(Xml.Trim)
            Return CType(S.Deserialize(R), T)
        End Using
    End Function

    Friend Function ToXml(ByVal Value As Object) As String
        Dim S As New System.Xml.Serialization.XmlSerializer(Value.GetType)
        Using W As New IO.StringWriter
            S.Serialize(W, Value)
            Return W.ToString
        End Using
    End Function
End Module
