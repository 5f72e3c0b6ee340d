Imports SyteTra

''' <summary>
''' Kinds of queue. The member order fixes their integer values: ACD 0, Presence 1, Group 2.
''' </summary>
Public Enum QueueTypes
    ACD
    Presence
    Group
End Enum

Namespace DB
    ''' <summary>Settings of the running program: the server address and the main database.</summary>
    Public Class Global_Settings
        ''' <summary>
        ''' Holds the values kept in the shared _Setting. The integers default to 0 and TS_CCO_Name
        ''' to an empty string until something sets them.
        ''' </summary>
        Public Class Setting
            Public TK As Integer
            Public TS_CCO_Name As String = ""
            Public TS_CCO_Port As Integer
            Public MaxOfferingDuration As Integer
        End Class

        ''' <summary>
        ''' Shared, so every part of the program reads and writes the same Setting instance. It is
        ''' created with the class, so callers never need to create it.
        ''' </summary>
        Public Shared _Setting As New Setting
        ''' <summary>The user name the agent logged on with.</summary>
        Public Shared MyUser As String = ""

        ''' <summary>
        ''' Opens the main database connection ("Main") through 011's DBConnection. A connection string
        ''' naming an ODBC driver or DSN goes over ODBC, whatever ConnectionTyp says.
        ''' </summary>
        Public Shared Function ConnectMain(ByVal ConnectionString As String, ByVal ConnectionTyp As Integer, ByVal ShowError As Boolean, ByVal UserName As String, ByVal Password As String) As Boolean
            Try
                ' The integer is cast straight to the enum, and a number with no matching member
                ' still converts. Only the driver/DSN check below overrides the result.
                Dim Typ = CType(ConnectionTyp, SyteTra.DB.DBConnection.ConnectionTyps)
                ' Upper-casing makes the check ignore case, so "dsn=MyData" and "Driver={...}"
                ' both match.
                Dim CS = ConnectionString.ToUpper
                ' Example: "Dsn=MyData;Uid=x" contains "DSN=", so the connection is forced to ODBC
                ' even if ConnectionTyp named another type.
                If CS.Contains("DRIVER=") OrElse CS.Contains("DSN=") Then Typ = SyteTra.DB.DBConnection.ConnectionTyps.ODBC
                ' The connection gets the name "Main". The result depends only on IsOpen, and a
                ' constructor that throws lands in the Catch below, which returns False.
                Dim Con As New SyteTra.DB.DBConnection("Main", ConnectionString, Typ, UserName, Password)
                Return Con.IsOpen
            Catch ex As Exception
                ' ShowError chooses between a message box for the agent and a plain trace entry.
                ' Either way the method returns False.
                If ShowError Then
                    Logging.TraceError("Datenbank", "Keine Verbindung zur Datenbank", ex, Log.TraceMessage.DisplayTypes.MsgBox)
                Else
                    Logging.TraceError(ex)
                End If
                Return False
            End Try
        End Function
    End Class
End Namespace

Namespace TK
    ''' <summary>Holds the agent's phone line: 011's TAPI line with the location's settings.</summary>
    Public Class TK_Handler
        ''' <summary>
        ''' Stays Nothing until a TK_Handler is constructed. Form_MakeCall checks for Nothing before
        ''' dialling.
        ''' </summary>
        Public Shared CTI As SyteTra.TK.I_CTI
        ''' <summary>
        ''' Points to the last TK_Handler constructed. Each new one replaces both this field and
        ''' CTI.
        ''' </summary>
        Public Shared Current_Handler As TK_Handler
        ''' <summary>Whether the panel itself answers ACD calls offered to the line.</summary>
        Public Shared HandleIncommincACDCalls As Boolean

        ''' <summary>
        ''' Builds a new line from TK_Setting and makes it the shared CTI for the whole program.
        ''' </summary>
        Public Sub New(ByVal Form As Form, ByVal TK_Setting As SyteTra.TK.I_TKSetting)
            CTI = New SyteTra.TK.TAPI.T_Line(TK_Setting)
            Current_Handler = Me
        End Sub
    End Class
End Namespace

''' <summary>
''' A tree of settings objects (TS_TreeView1) beside 011's Property_View, which edits the selected one.
''' </summary>
Public Class TS_TreePropertyControl
    Inherits SplitContainer

    ''' <summary>
    ''' WithEvents and public, so the host can handle the tree's events. It fills Panel1.
    ''' </summary>
    Public WithEvents TS_TreeView1 As New TS_TreeView With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' Fills Panel2 and is given the tree in the constructor, before any node exists.
    ''' </summary>
    Private PropertyView As New SyteTra.Tree.Property_View With {.Dock = DockStyle.Fill}

    ''' <summary>
    ''' Must implement the bindable-node interface, or Create adds nothing.
    ''' </summary>
    Public Property Root_Object As Object
    Public Property ShowDetailControl As Boolean
    Public Property ShowMainToolbar As Boolean
    Public Property ShowPropertyControl As Boolean = True

    Public Sub New()
        Panel1.Controls.Add(TS_TreeView1)
        Panel2.Controls.Add(PropertyView)
        PropertyView.TreeView = TS_TreeView1
    End Sub

    ''' <summary>
    ''' Passes straight through to the property view. Nothing is stored in this control.
    ''' </summary>
    Public Property ShowPropertyGrid As Boolean
        Get
            Return PropertyView.ShowPropertyGrid
        End Get
        Set(ByVal value As Boolean)
            PropertyView.ShowPropertyGrid = value
        End Set
    End Property

    ''' <summary>Puts Root_Object into the tree as its root node.</summary>
    Public Sub Create()
        ' Any other object, Nothing included, leaves the tree unchanged without error. Each call
        ' adds another root node, so calling Create twice shows the object twice.
        If TypeOf Root_Object Is SyteTra.Tree.I_TreeNodeBindable Then
            TS_TreeView1.Nodes.Add(New TS_TreeNode(CType(Root_Object, SyteTra.Tree.I_TreeNodeBindable)))
        End If
    End Sub
End Class

''' <summary>The log-on dialog: user name and, where asked for, password; OK logs on at the server.</summary>
Public Class Form_Login_TCP
    Inherits Form

    Private TextBoxUser As New TextBox With {.Location = New Point(110, 80), .Width = 180}
    Private TextBoxPassword As New TextBox With {.Location = New Point(110, 110), .Width = 180, .UseSystemPasswordChar = True}
    Private LabelPassword As New Label With {.Text = "Passwort:", .Location = New Point(12, 113), .AutoSize = True}
    Private LabelError As New Label With {.Location = New Point(12, 140), .Size = New Size(280, 30), .ForeColor = Color.Red}
    ''' <summary>
    ''' Has no DialogResult, so a click does not close the dialog. Only a TCPConnected answer from
    ''' the server closes it with OK.
    ''' </summary>
    Private WithEvents ButtonOK As New Button With {.Text = "Anmelden", .Location = New Point(134, 175), .Width = 75}
    ''' <summary>
    ''' Its DialogResult Cancel closes the modal dialog, so Show_Form returns False.
    ''' </summary>
    Private ButtonCancel As New Button With {.Text = "Abbrechen", .Location = New Point(215, 175), .Width = 75, .DialogResult = DialogResult.Cancel}
    Private PictureLogo As New PictureBox With {.Location = New Point(12, 8), .Size = New Size(278, 64), .SizeMode = PictureBoxSizeMode.Zoom}
    ''' <summary>
    ''' WithEvents so the dialog hears the server's answer. Show_Form sets it before ShowDialog, and
    ''' ButtonOK_Click needs it set.
    ''' </summary>
    Private WithEvents _RTS As WF.Server.RTS.RTS_Client
    ''' <summary>
    ''' True only between a log-on request and the server's answer. Answers arriving at other times
    ''' are ignored.
    ''' </summary>
    Private _Waiting As Boolean

    Public Sub New()
        Me.Text = "Anmeldung"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(304, 210)
        Me.Controls.AddRange(New Control() {PictureLogo, New Label With {.Text = "Benutzer:", .Location = New Point(12, 83), .AutoSize = True}, TextBoxUser, LabelPassword, TextBoxPassword, LabelError, ButtonOK, ButtonCancel})
        Me.AcceptButton = ButtonOK
        Me.CancelButton = ButtonCancel
    End Sub

    ''' <summary>Shows the dialog until the log-on succeeds (True) or the agent cancels (False).</summary>
    Public Shared Function Show_Form(ByVal RTS As WF.Server.RTS.RTS_Client, ByVal Server As String, ByVal Port As Integer, ByVal UserName As String, ByVal Password As String, ByVal Info As String, ByVal Tries As Integer, ByVal SavePassword As Boolean, ByVal ShowPassword As Boolean, ByVal Logo As Bitmap) As Boolean
        ' Using disposes the dialog once ShowDialog returns. The RTS_Client passed in stays with
        ' the caller.
        Using F As New Form_Login_TCP
            F._RTS = RTS
            ' Example: server "srv" and port 4000 give the title "Anmeldung an srv:4000".
            F.Text = "Anmeldung an " & Server & ":" & Port
            F.TextBoxUser.Text = UserName
            F.TextBoxPassword.Text = Password
            ' With ShowPassword False both field and label are hidden, but the Password passed in
            ' is still sent on OK.
            F.TextBoxPassword.Visible = ShowPassword
            F.LabelPassword.Visible = ShowPassword
            F.LabelError.Text = Info
            F.PictureLogo.Image = Logo
            ' True only when the TCPConnected answer set DialogResult to OK.
            Return F.ShowDialog = DialogResult.OK
        End Using
    End Function

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        ' The user name is trimmed, but the password is taken as typed, so spaces in it count.
        _RTS.UserName = TextBoxUser.Text.Trim
        _RTS.Password = TextBoxPassword.Text
        LabelError.Text = ""
        ' Set before sending so the server's answer is not dropped as unasked. Disabling OK stops
        ' a second request while waiting.
        _Waiting = True
        ButtonOK.Enabled = False
        ' LogOn returns False only when LOGON could not be sent, and then the dialog is ready
        ' again at once. True means only that the line went out; the event handler below decides
        ' success.
        If Not _RTS.LogOn() Then
            LabelError.Text = "Keine Verbindung zum Server"
            _Waiting = False
            ButtonOK.Enabled = True
        End If
    End Sub

    Private Sub _RTS_Received_ServerInformation(ByVal Sender As Object, ByVal e As WF.Server.RTS.ServerInformation_EventArgs) Handles _RTS.Received_ServerInformation
        ' Drops answers that were not awaited or that arrive before the window has a handle, since
        ' BeginInvoke needs one.
        If Not _Waiting OrElse Not IsHandleCreated Then Exit Sub
        ' The event can come from the network side. BeginInvoke moves the work onto the dialog's
        ' own thread, which owns the controls.
        BeginInvoke(Sub()
                        _Waiting = False
                        ' SetConfig raises TCPConnected after an accepted log-on, and setting
                        ' DialogResult closes the modal dialog. Any other type, such as
                        ' LoginError, shows the server's text and lets the agent try again.
                        If e.InfoType = WF.Server.RTS.ServerInformation_EventArgs.InfoTyps.TCPConnected Then
                            DialogResult = DialogResult.OK
                        Else
                            LabelError.Text = e.Info
                            ButtonOK.Enabled = True
                        End If
                    End Sub)
    End Sub
End Class

''' <summary>Asks the agent to confirm or change a number before it is dialled.</summary>
Public Class Form_MakeCall
    Inherits Form

    Private TextBoxNumber As New TextBox With {.Location = New Point(12, 12), .Width = 200}
    ''' <summary>
    ''' DialogResult OK makes a click close the dialog with OK.
    ''' </summary>
    Private WithEvents ButtonCall As New Button With {.Text = "Wählen", .Location = New Point(218, 10), .DialogResult = DialogResult.OK}

    Public Sub New()
        Me.Text = "Anrufen"
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(300, 44)
        Me.Controls.AddRange(New Control() {TextBoxNumber, ButtonCall})
        ' Enter dials.
        Me.AcceptButton = ButtonCall
    End Sub

    ''' <summary>With ShowForm the number is shown for confirmation first; else it is dialled at once.</summary>
    Public Overloads Shared Sub Show(ByVal Owner As IWin32Window, ByVal PhoneNumber As String, ByVal ShowForm As Boolean)
        If ShowForm Then
            Using F As New Form_MakeCall
                F.TextBoxNumber.Text = PhoneNumber
                ' Cancelling or closing the window ends the call without dialling.
                If F.ShowDialog(Owner) <> DialogResult.OK Then Exit Sub
                ' The edited number replaces the one passed in. Trimming turns an all-blank entry
                ' into "", which is then not dialled.
                PhoneNumber = F.TextBoxNumber.Text.Trim
            End Using
        End If
        ' Nothing is dialled for an empty number or before a TK_Handler has created the line.
        If PhoneNumber <> "" AndAlso TK.TK_Handler.CTI IsNot Nothing Then
            ' Only the number is passed on; the other arguments are empty strings and False.
            TK.TK_Handler.CTI.MakeCall(PhoneNumber, "", "", False, False, "")
        End If
    End Sub
End Class
