Imports SyteTra
Imports System.Xml.Serialization

Namespace WF.Server.RTS

    ''' <summary>
    ''' The configuration the server sends to an agent after log-on (RTS.SetConfig, XML).
    ''' </summary>
    Public Class Client_Config
        Public User As New USERS.User
        Public UserSetting As New USERS.UserSetting
        ''' <summary>Empty: the panel uses no database.</summary>
        Public MainConnectionString As String = ""
        Public DBUserName As String = ""
        Public DBPassword As String = ""
        Public UpdatePath As String = ""
        Public UpdateServer As String = ""
        Public AutoUpdate As Boolean
        Public HelpFile As String = ""
        Public AppCaption As String = ""
        Public TK_Location As New TK_Location
        Public MaxWorkSetMB As Integer = 240
        Public MaxOfferingDuration As Integer = 30
        ''' <summary>Seconds after which the callback warning pops up again; 0 never.</summary>
        Public CallBackPopUpIntervall As Integer = 300
        Public Config As New Settings.Konfig
        Public Queues As New List(Of Queue)
        <XmlIgnore()> Public CommandLineAnalyser As New CommandLineAnalyser

        ''' <summary>Runs the code function FunctionName of the function group GroupName, if configured.</summary>
        Public Function ExecuteInternalFunctionCode(ByVal GroupName As String, ByVal FunctionName As String, ByVal RTS As RTS_Client, ByVal Parameter As Object) As Object
            ' The first group whose Name and InternalFunctionName both match, ignoring case, runs;
            ' later groups with the same pair never do. Example: GroupName "monitor" with
            ' FunctionName "create_monitor" matches a group named "Monitor" with function
            ' "CREATE_MONITOR".
            For Each FG In Config.FunctionGroups
                If String.Equals(FG.Name, GroupName, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(FG.InternalFunctionName, FunctionName, StringComparison.OrdinalIgnoreCase) Then
                    ' The group runs on the configured form table group, visible and activated,
                    ' without waiting; whatever it returns goes straight back to the caller.
                    Return FG.Execute(Config.FormTableGroup, True, True, Parameter, False)
                End If
            Next
            ' Also reached when FunctionGroups is empty, so a caller cannot tell this Nothing
            ' apart from a function that itself returned Nothing.
            Return Nothing
        End Function
    End Class

    ''' <summary>The telephony location of the agent: which TAPI provider and line settings.</summary>
    Public Class TK_Location
        Public TapiProviderName As String = ""
        ''' <summary>
        ''' Not serialized: the line settings never travel in the XML, and each location starts with
        ''' a new TKSetting.
        ''' </summary>
        <XmlIgnore()> Public TK_Setting As SyteTra.TK.I_TKSetting = New SyteTra.TK.TKSetting

        ''' <summary>Hands the location's line settings to the open line.</summary>
        Public Sub SetSetting()
            ' Without an open line this does nothing and nothing is remembered, so it has to run
            ' again once CTI exists.
            If TK.TK_Handler.CTI IsNot Nothing Then TK.TK_Handler.CTI.TK_Settings = TK_Setting
        End Sub
    End Class

    ''' <summary>
    ''' Carries out the arguments a second start of the panel hands to the first one:
    ''' CALL=&lt;number&gt; or tel:&lt;number&gt; dials the number.
    ''' </summary>
    Public Class CommandLineAnalyser
        ''' <summary>
        ''' Each argument is handled on its own, so several numbers in one start each lead to their
        ''' own MakeCall.
        ''' </summary>
        Public Sub Execute(ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs)
            For Each Arg In e.CommandLine
                Dim Number As String = Nothing
                ' The prefix test ignores case, but the number is cut from the original argument:
                ' "call=12345" and "TEL:12345" both give "12345".
                If Arg.ToUpper.StartsWith("CALL=") Then Number = Arg.Substring(5)
                If Arg.ToLower.StartsWith("tel:") Then Number = Arg.Substring(4)
                ' A bare prefix such as "CALL=" leaves an empty number. That case, any other
                ' argument, and a number when no line exists are only logged, not kept for later.
                If Not String.IsNullOrEmpty(Number) AndAlso TK.TK_Handler.CTI IsNot Nothing Then
                    TK.TK_Handler.CTI.MakeCall(Number, "", "", False, False, "")
                Else
                    Logging.TraceInformation("CommandLineAnalyser: " & Arg)
                End If
            Next
        End Sub
    End Class

    Public Class Queue
        Public Name As String = ""
        Public Address As String = ""
        Public QueueType As QueueTypes
    End Class

    ''' <summary>One queue (or one agent's presence) the agent watches.</summary>
    Public Class Queue_Monitor
        Public Queue As Queue
        ''' <summary>The line the queue's calls arrive on, where the panel has one.</summary>
        Public T_Line As SyteTra.TK.I_CTI
    End Class

    ''' <summary>One contact of a search result: name and number; a click on the number asks for a call.</summary>
    Public Class ContactDetail_Control
        Inherits UserControl

        Private _Contact As Contact.Contact
        Private _QueueMonitor As Queue_Monitor
        Private LabelName As New Label With {.AutoSize = False, .Dock = DockStyle.Fill}
        ''' <summary>
        ''' WithEvents lets LinkPhone_LinkClicked hook the click through its Handles clause.
        ''' </summary>
        Private WithEvents LinkPhone As New LinkLabel With {.AutoSize = True, .Dock = DockStyle.Right}

        Public Sub New()
            Me.Size = New Size(400, 34)
            ' Docked controls are laid out from the last added to the first, so the right-docked
            ' link takes its strip before the label fills what is left.
            Me.Controls.Add(LabelName)
            Me.Controls.Add(LinkPhone)
        End Sub

        Public Property Contact As Contact.Contact
            Get
                Return _Contact
            End Get
            Set(ByVal value As Contact.Contact)
                _Contact = value
                ' The value must not be Nothing. Example: Name "Service" and Company "Nord" show
                ' "Service (Nord)"; an empty or missing company shows just "Service".
                LabelName.Text = value.Name & If(String.IsNullOrEmpty(value.Company), "", " (" & value.Company & ")")
                LinkPhone.Text = value.Telephone
            End Set
        End Property

        Public Property QueueMonitor As Queue_Monitor
            Get
                Return _QueueMonitor
            End Get
            Set(ByVal value As Queue_Monitor)
                _QueueMonitor = value
                ' A linked queue monitor tints the row Honeydew; setting Nothing returns it to the
                ' default control colour.
                Me.BackColor = If(value IsNot Nothing, Color.Honeydew, SystemColors.Control)
            End Set
        End Property

        Private Sub LinkPhone_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkPhone.LinkClicked
            ' Dials the stored contact's number, not the link text, through the server connection
            ' and passes this control along; Contact must be set before the click.
            TCP_Agent_Sender.TCP.RTS.MakeCall(Me, _Contact.Telephone, "", "")
        End Sub
    End Class

    ''' <summary>A window listing the queues the agent watches.</summary>
    Public Class FormMonitor
        Inherits Form

        ''' <summary>
        ''' One monitor window at a time, shared by every caller of ShowMonitor and CloseMonitor.
        ''' </summary>
        Private Shared _Instance As FormMonitor
        ''' <summary>
        ''' Protected so FormFullScreen can enlarge its font and hook its double-click.
        ''' </summary>
        Protected ListViewQueues As New ListView With {.Dock = DockStyle.Fill, .View = View.Details}

        Public Sub New()
            Me.Text = "Monitor"
            Me.Size = New Size(420, 300)
            ListViewQueues.Columns.Add("Warteschlange", 200)
            ListViewQueues.Columns.Add("Adresse", 120)
            Me.Controls.Add(ListViewQueues)
        End Sub

        Protected Sub Fill()
            ListViewQueues.Items.Clear()
            ' Rows come from the connection's Queue_Monitors, not from Config.Queues; clearing
            ' first keeps repeated calls from adding duplicate rows.
            For Each QM In TCP_Agent_Sender.TCP.RTS.Queue_Monitors.Values
                ListViewQueues.Items.Add(New ListViewItem(New String() {QM.Queue.Name, QM.Queue.Address}))
            Next
        End Sub

        Public Shared Function CanShow(ByVal MainConfig As Settings.Konfig, ByVal Config As Client_Config) As Boolean
            ' True only with at least one configured queue and no monitor already open. Example:
            ' two queues and no window give True; after ShowMonitor it gives False until the
            ' window is closed.
            Return Config IsNot Nothing AndAlso Config.Queues.Count > 0 AndAlso Not CanClose
        End Function

        Public Shared ReadOnly Property CanClose As Boolean
            Get
                ' Closing a shown form disposes it, so after the agent closes the window this
                ' turns False even though _Instance still points to it.
                Return _Instance IsNot Nothing AndAlso Not _Instance.IsDisposed
            End Get
        End Property

        Public Shared Sub ShowMonitor(ByVal MainConfig As Settings.Konfig, ByVal Config As Client_Config)
            ' An open window is reused; a missing or disposed one is replaced by a new one.
            If Not CanClose Then _Instance = New FormMonitor
            ' Refilled on every call so that a reused window shows the current queues.
            _Instance.Fill()
            _Instance.Show()
            _Instance.Activate()
        End Sub

        Public Shared Sub CloseMonitor()
            If CanClose Then _Instance.Close()
            ' Cleared in every case, so the next ShowMonitor builds a new window.
            _Instance = Nothing
        End Sub
    End Class

    ''' <summary>The monitor over the whole screen.</summary>
    Public Class FormFullScreen
        Inherits FormMonitor

        ''' <summary>
        ''' A separate shared field, so the full-screen window is tracked apart from FormMonitor's
        ''' window and both can be open at once.
        ''' </summary>
        Private Shared _Instance As FormFullScreen

        Public Sub New()
            Me.Text = "Vollbild"
            Me.FormBorderStyle = FormBorderStyle.None
            Me.WindowState = FormWindowState.Maximized
            ListViewQueues.Font = New Font(ListViewQueues.Font.FontFamily, 20)
            ' With no border there is no caption bar to close it from; a double-click on the list
            ' closes it.
            AddHandler ListViewQueues.DoubleClick, Sub() Me.Close()
        End Sub

        ''' <summary>
        ''' Shadows the base check, so calls made through FormFullScreen test the full-screen
        ''' window; the queue test is the same.
        ''' </summary>
        Public Shared Shadows Function CanShow(ByVal MainConfig As Settings.Konfig, ByVal Config As Client_Config) As Boolean
            Return Config IsNot Nothing AndAlso Config.Queues.Count > 0 AndAlso Not CanClose
        End Function

        Public Shared Shadows ReadOnly Property CanClose As Boolean
            Get
                Return _Instance IsNot Nothing AndAlso Not _Instance.IsDisposed
            End Get
        End Property

        Public Shared Sub ShowFullScreen(ByVal MainConfig As Settings.Konfig, ByVal Config As Client_Config)
            If Not CanClose Then _Instance = New FormFullScreen
            _Instance.Fill()
            ' Unlike ShowMonitor, this does not call Activate afterwards.
            _Instance.Show()
        End Sub

        Public Shared Sub CloseFullScreen()
            If CanClose Then _Instance.Close()
            _Instance = Nothing
        End Sub
    End Class

End Namespace
