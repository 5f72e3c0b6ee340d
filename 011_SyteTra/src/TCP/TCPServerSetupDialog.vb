' Lets the user enter a TCP server address and port, validate them, optionally test a connection,
' and hand the accepted values back. A caller creates the dialog, usually with current values that
' are copied into the text boxes. It then calls a ShowDialog overload and, on OK, reads Server and
' Port. Both overloads reset the result field to Cancel, and only Apply sets it to OK after
' ValidateForm passes.
Imports System.Text.RegularExpressions

Namespace TCP
Public Class TCPServerSetupDialog
#Region "Properties"

    ''' <summary>
    ''' Returned by both ShowDialog overloads in place of the base result, so closing the window any
    ''' way other than Apply yields Cancel.
    ''' </summary>
    Private result As DialogResult = DialogResult.Cancel

    Private _server As String = String.Empty
    Private _port As Integer = 0


    Private WithEvents TCP_Client As TCP_Client

    Private connected As Boolean = False

    Public ReadOnly Property Server As String
        Get
            Return _server
        End Get
    End Property

    ''' <summary>
    ''' Returned as text so it can go straight into the port text box; an unset port reads as "0".
    ''' </summary>
    Public ReadOnly Property Port As String
        Get
            Return CStr(_port)
        End Get
    End Property

#End Region

#Region "Construction & Destruction"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal server As String, ByVal port As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _server = server
        _port = port
        ' Runs after the fields are set because it reads them through the properties.
        UpdateGUI()
    End Sub

#End Region

    Public Overloads Function ShowDialog() As DialogResult
        ' Reset on each call, so showing the dialog again does not report OK from an earlier
        ' Apply.
        result = Windows.Forms.DialogResult.Cancel
        MyBase.ShowDialog()
        Return result
    End Function

    Public Overloads Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        result = Windows.Forms.DialogResult.Cancel
        MyBase.ShowDialog(owner)
        Return result
    End Function

#Region "GUI Events"

    Private Sub UpdateGUI()
        TextBoxServer.Text = Me.Server
        TextBoxPort.Text = Me.Port
    End Sub

    Private Sub buttonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
        If ValidateForm() = False Then Return
        ' Fields change only after validation passes, so Cancel keeps the previous values.
        _server = TextBoxServer.Text
        ' Validation guarantees a numeric port here, so the parse cannot fail.
        Integer.TryParse(TextBoxPort.Text, _port)
        result = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        result = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function ValidateForm() As Boolean
        Dim msg As String = String.Empty

        ' Each later failing check overwrites msg, so only the last failure is shown: an empty
        ' server with port "abc" reports the invalid port.
        If TextBoxServer.Text = String.Empty Then msg = "Bitte tragen Sie einen Server ein."
        If TextBoxPort.Text = String.Empty Then msg = "Bitte tragen Sie einen Port ein."

        ' The port must be one to five digits in the range 1 to 65535: "80", "8999" and "65535" pass.
        Dim pattern As New Regex("^[0-9]{1,5}$")
        ' OrElse stops at the failed pattern, so CInt never sees an empty or non-digit port.
        If pattern.IsMatch(TextBoxPort.Text) = False OrElse CInt(TextBoxPort.Text) < 1 OrElse CInt(TextBoxPort.Text) > 65535 Then msg = "Der angegebene Port ist ungültig."

        pattern = New Regex("^[0-9\.]+$")
        If pattern.IsMatch(TextBoxServer.Text) = True Then
            pattern = New Regex("^(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)$")
            If pattern.IsMatch(TextBoxServer.Text) = False Then msg = "Die Server IP Adresse ist ungültig."
        End If

        If msg <> String.Empty Then
            System.Windows.Forms.MessageBox.Show(Me, msg, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
            Return False
        End If

        Return True
    End Function

    Private Sub ButtonTestConnection_Click(sender As Object, e As EventArgs) Handles ButtonTestConnection.Click
        ' Cleared first so a success from an earlier test does not count.
        connected = False
        If ValidateForm() = False Then Return

        Try
            'Try to connect to the server
            TCP_Client = New TCP_Client
            Dim portNumber As Integer = 8999
            Integer.TryParse(TextBoxPort.Text, portNumber)

            AddHandler TCP_Client.Connected, AddressOf TCP_Client_Connected
            TCP_Client.ConnectTCPClient(TextBoxServer.Text, portNumber, 10000, 20000, True, TCP_Client.AddressFamilieModes.IP6_IP4)

            ' Polls every 100 ms for up to three seconds, about 30 checks, until the Connected
            ' handler sets the flag.
            Dim endTime As DateTime = DateTime.Now + TimeSpan.FromSeconds(3)
            While endTime > DateTime.Now AndAlso Not connected
                Threading.Thread.Sleep(100)
            End While

        Catch ex As Exception
            Logging.TraceError(ex)
        Finally
            ' Runs on success, timeout or error, so the test always ends with the client
            ' disconnected and disposed.
            If TCP_Client IsNot Nothing Then
                TCP_Client.Disconnect()
                TCP_Client.Dispose()
            End If
            TCP_Client = Nothing
        End Try

        If connected = True Then
            System.Windows.Forms.MessageBox.Show(Me, "Verbindung erfolgreich hergestellt.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Else
            System.Windows.Forms.MessageBox.Show(Me, "Verbindung konnte nicht hergestellt werden.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
        End If
    End Sub


    ''' <summary>
    ''' Attached with AddHandler during the test, and only records that the connection came up.
    ''' </summary>
    Private Sub TCP_Client_Connected(sender As TCP_Client)
        connected = True
    End Sub

    Private Sub TCPServerSetupDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        WinAPI.User32.SetForegroundWindow(Me.Handle)
    End Sub
#End Region

End Class
End Namespace
