Imports SyteTra
Imports System.Xml.Serialization

Namespace WF.Server.Contact
    ''' <summary>
    ''' XmlSerializer fills this from the server's XML in RTS_Client.SetSearchResult. The public
    ''' fields are what it reads and writes.
    ''' </summary>
    Public Class SearchResult
        ''' <summary>
        ''' XmlSerializer writes and reads enum members by name, so the XML must carry exactly these
        ''' names.
        ''' </summary>
        Public Enum SearchTypes
            Contact
            Phone
            SuggestNumbers
            FaxComplExt
            HistoryResult
        End Enum
        Public SearchType As SearchTypes
        ''' <summary>1 for a search the agent started.</summary>
        Public DB_Key As Integer
        ''' <summary>
        ''' Starts as an empty list, so an answer without contacts leaves an empty list rather than
        ''' Nothing.
        ''' </summary>
        Public Contacts As New List(Of Contact)
    End Class

    ''' <summary>
    ''' The fields default to "", so elements missing from the XML read as empty strings, not
    ''' Nothing.
    ''' </summary>
    Public Class Contact
        Public Name As String = ""
        Public Company As String = ""
        Public Telephone As String = ""
    End Class
End Namespace

Namespace WF.Server.Conversation
    ''' <summary>A chat with another agent or a customer.</summary>
    Public Class Conversation
        Public Id As String = ""
        Public Partner As String = ""
        Public Messages As New List(Of String)
        ''' <summary>The agent has looked at the chat since its last message.</summary>
        <XmlIgnore()> Public Seen As Boolean
        ''' <summary>
        ''' XmlIgnore keeps the window and the seen flag out of the XML. They live only in memory,
        ''' on the object the ConversationManager keeps.
        ''' </summary>
        <XmlIgnore()> Public Conversation_Form As Form
    End Class

    Public Class ConversationManager
        ''' <summary>
        ''' Keyed by conversation Id, so each Id is stored once.
        ''' </summary>
        Public AllConversations As New Dictionary(Of String, Conversation)

        ''' <summary>
        ''' Builds a new list on every read. Changing that list does not touch the dictionary.
        ''' </summary>
        Public ReadOnly Property UnSeen_Conversations As List(Of Conversation)
            Get
                Return AllConversations.Values.Where(Function(c) Not c.Seen).ToList
            End Get
        End Property

        ''' <summary>Takes a conversation from the server: new, or new messages of a known one.</summary>
        Public Function Add(ByVal Conversation As Conversation) As Conversation
            Dim Known As Conversation = Nothing
            ' For a known Id the incoming object is only a carrier. Its messages are appended to
            ' the stored conversation, and its other fields, Partner included, are dropped.
            If AllConversations.TryGetValue(Conversation.Id, Known) Then
                ' Example: stored "a" has 2 messages and incoming "a" has 1. Afterwards the stored
                ' object has 3 messages, Seen is False, and it is the one returned.
                Known.Messages.AddRange(Conversation.Messages)
                Known.Seen = False
                Return Known
            End If
            ' A new Id is stored as received, and Seen starts False because the XML never carries
            ' it.
            AllConversations(Conversation.Id) = Conversation
            Return Conversation
        End Function

        ''' <summary>Opens the chat window; without Activate it does not take the focus, so the chat stays unseen.</summary>
        Public Sub ShowConversation(ByVal Conversation As Conversation, ByVal Owner As Form, ByVal Activate As Boolean)
            ' A new window is made on first show, or after the agent closed the last one, because
            ' closing a modeless form disposes it.
            If Conversation.Conversation_Form Is Nothing OrElse Conversation.Conversation_Form.IsDisposed Then
                Conversation.Conversation_Form = New Form_Conversation(Conversation)
            End If
            ' Rewrites the text with all messages, so a reused window also shows those added
            ' since.
            CType(Conversation.Conversation_Form, Form_Conversation).ShowMessages()
            ' Both branches call Show. Because the form sets ShowWithoutActivation, Show alone
            ' does not take the focus, and only Activate leads to the Activated event that marks
            ' the chat seen.
            If Activate Then
                Conversation.Conversation_Form.Show()
                Conversation.Conversation_Form.Activate()
            Else
                Conversation.Conversation_Form.Show()
            End If
        End Sub
    End Class

    Public Class Form_Conversation
        Inherits Form

        Private _Conversation As Conversation
        Private TextBoxMessages As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}

        Public Sub New(ByVal Conversation As Conversation)
            _Conversation = Conversation
            Me.Text = "Chat: " & Conversation.Partner
            Me.Size = New Size(360, 280)
            Me.ShowInTaskbar = True
            Me.Controls.Add(TextBoxMessages)
        End Sub

        ''' <summary>
        ''' Returning True makes Show leave the focus where it was. This is what keeps a chat opened
        ''' without Activate unseen.
        ''' </summary>
        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Sub ShowMessages()
            ' One line per message, joined with CRLF. An empty list gives empty text.
            TextBoxMessages.Text = String.Join(vbCrLf, _Conversation.Messages)
        End Sub

        ''' <summary>
        ''' Marks the chat seen whenever its window gets the focus. A later Add for the same Id
        ''' clears the mark again.
        ''' </summary>
        Private Sub Form_Conversation_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
            _Conversation.Seen = True
        End Sub
    End Class
End Namespace

Namespace WF.Server.Media
    Public Class MediaUser
        ''' <summary>
        ''' SetConfig sets this from the configuration's AgentID.
        ''' </summary>
        Public Id As String = ""
    End Class

    ''' <summary>A contact by another medium (mail, fax, web) that the server routes to an agent.</summary>
    Public Class MediaContact
        Public Enum CCContactState
            Dialing
            Connected
            Finished
        End Enum

        ''' <summary>No media contact is shown until the panel has set up its views.</summary>
        Public Shared BlockShow As Boolean = True

        Public Id As String = ""
        Public State As CCContactState
        Public AssignedAgent As String = ""
        Public AutoAccept As Boolean
        Public From As String = ""
        Public Subject As String = ""

        ''' <summary>Takes the contact for the agent (ACCEPTMEDIACONTACT id;agent).</summary>
        Public Sub AcceptCCContact(ByVal AgentId As String)
            ' Sends "ACCEPTMEDIACONTACT <Id>;<AgentId>", for example "ACCEPTMEDIACONTACT
            ' 17;agent5". The send result is not passed back to the caller.
            TCP_Agent_Sender.Send("ACCEPTMEDIACONTACT " & Id & ";" & AgentId)
        End Sub

        ''' <summary>
        ''' Both contact forms display this text: From on the first line and Subject on the second.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return From & vbCrLf & Subject
        End Function
    End Class

    Public Class Form_MediaControl
        Inherits Form

        Private TextBoxContact As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill}

        Public Sub New()
            Me.Size = New Size(420, 300)
            Me.Controls.Add(TextBoxContact)
        End Sub

        Public Shared Sub ShowMediaContact(ByVal MediaContact As MediaContact)
            ' Each call opens a new modeless window titled with the Subject; no window is reused.
            Dim F As New Form_MediaControl
            F.Text = MediaContact.Subject
            F.TextBoxContact.Text = MediaContact.ToString
            F.Show()
        End Sub
    End Class

    ''' <summary>Asks the agent whether to take a media contact offered to him.</summary>
    Public Class Form_AcceptMediaContact
        Public Shared Sub ShowMediaContact(ByVal MediaContact As MediaContact)
            ' Any answer but Yes sends nothing. The agent id comes from the session's MyMediaUser,
            ' which SetConfig sets after log-on.
            If MessageBox.Show(MediaContact.ToString, "Kontakt annehmen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                MediaContact.AcceptCCContact(TCP_Agent_Sender.TCP.RTS.MyMediaUser.Id)
            End If
        End Sub
    End Class
End Namespace

Namespace WF.Server.CallBack
    ''' <summary>
    ''' RTS_Client.SetCallBacks reads a list of these from the server's XML.
    ''' </summary>
    Public Class CallBackItem
        Public Name As String = ""
        Public PhoneNumber As String = ""
        Public DueTime As Date
        Public Overrides Function ToString() As String
            ' The "g" format gives the current culture's short date and short time, followed by
            ' name and number, each separated by two spaces.
            Return DueTime.ToString("g") & "  " & Name & "  " & PhoneNumber
        End Function
    End Class

    Public Class JournalItem
        Public Text As String = ""
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>Settings of the callback warning (shown on the About page's binding source).</summary>
    Public Class CallbackSettings
    End Class

    Public Class CBWarningLevelReachedEventArgs
        Inherits EventArgs
        Public ListOfWarningCallBacks As List(Of CallBackItem)
        Public CallBackItemWasAdded As Boolean
        ''' <summary>
        ''' Copied from the client configuration; it stays 0 when no configuration has arrived.
        ''' </summary>
        Public PopUpIntervall As Integer
    End Class

    Public Class CallBackWarningPopUp
        Inherits Form

        ''' <summary>
        ''' The one pop-up shared by all callers.
        ''' </summary>
        Private Shared _Form As CallBackWarningPopUp
        Private ListBoxItems As New ListBox With {.Dock = DockStyle.Fill}

        Public Sub New()
            Me.Text = "Fällige Rückrufe"
            Me.Size = New Size(380, 220)
            Me.TopMost = True
            Me.Controls.Add(ListBoxItems)
        End Sub

        ''' <summary>
        ''' Returns the open pop-up, or makes a new one when there is none or the last one was
        ''' closed and so disposed.
        ''' </summary>
        Public Shared ReadOnly Property CallBackWarning_Form As CallBackWarningPopUp
            Get
                If _Form Is Nothing OrElse _Form.IsDisposed Then _Form = New CallBackWarningPopUp
                Return _Form
            End Get
        End Property

        ''' <summary>
        ''' Closes the pop-up if it is open and forgets it, so the next read of CallBackWarning_Form
        ''' builds a fresh one.
        ''' </summary>
        Public Shared Sub CallBackWarning_Form_Close()
            If _Form IsNot Nothing AndAlso Not _Form.IsDisposed Then _Form.Close()
            _Form = Nothing
        End Sub

        ''' <summary>
        ''' Refills the list from scratch on each call: callbacks first, then journal entries, each
        ''' shown through its ToString. Neither list may be Nothing, since For Each over Nothing
        ''' throws.
        ''' </summary>
        Public Overloads Sub Show(ByVal CallBacks As List(Of CallBackItem), ByVal Journal As List(Of JournalItem))
            ListBoxItems.Items.Clear()
            For Each C In CallBacks
                ListBoxItems.Items.Add(C)
            Next
            For Each J In Journal
                ListBoxItems.Items.Add(J)
            Next
            MyBase.Show()
        End Sub
    End Class
End Namespace

Namespace WF.Server.Events
    Public Enum EventTypes
        OnStartApplication
        OnShutDownApplication
    End Enum

    Public Enum ActionTypes
        LogOn
        LogOff
        SetPresence
    End Enum

    ''' <summary>An action the agent set to run on an event of the panel.</summary>
    Public Class EventItem
        Public EventType As EventTypes
        Public ActionType As ActionTypes
        Public Parameter As String = ""

        ''' <summary>Carries out the action; Ask lets the agent confirm a log-on or log-off first.</summary>
        Public Function ExecuteEvent(ByVal RTS As RTS.RTS_Client, ByVal Manager As UserEventManager, ByVal Ask As Boolean) As Boolean
            ' The log-on and log-off actions map onto an AGENTSTATE command. SetPresence forwards
            ' Parameter as the state.
            Select Case ActionType
                Case ActionTypes.LogOn, ActionTypes.LogOff
                    Dim Text = If(ActionType = ActionTypes.LogOn, "An den Warteschlangen anmelden?", "Von den Warteschlangen abmelden?")
                    ' With Ask, any answer but Yes stops the action and returns False. Without Ask
                    ' the command is sent directly.
                    If Ask AndAlso MessageBox.Show(Text, "CYSAREX-AgentPanel", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
                    ' The enum name itself is the argument, giving "AGENTSTATE LogOn" or
                    ' "AGENTSTATE LogOff". The result tells whether the line could be sent.
                    Return RTS.Send("AGENTSTATE " & ActionType.ToString)
                Case ActionTypes.SetPresence
                    ' True is returned whatever the send did.
                    RTS.SetPresence(Parameter)
                    Return True
            End Select
            ' Reached only for an ActionType value outside the enum's members.
            Return False
        End Function
    End Class

    Public Class UserEventManager
        ''' <summary>
        ''' Init keeps the client and Dispose clears it. ExecuteEvent works with the RTS passed to
        ''' it.
        ''' </summary>
        Private _RTS As RTS.RTS_Client

        Public Sub Init(ByVal RTS As RTS.RTS_Client)
            _RTS = RTS
        End Sub

        Public Sub Dispose()
            _RTS = Nothing
        End Sub

        ''' <summary>Runs the agent's actions for the event; True when one ran.</summary>
        Public Function ExecuteEvent(ByVal RTS As RTS.RTS_Client, ByVal EventType As EventTypes, ByVal Ask As Boolean) As Boolean
            ' Before SetConfig there is no configuration, so no action runs.
            If RTS.RTS_Client_Config Is Nothing Then Return False
            Dim Done As Boolean = False
            ' Every item for the event runs in list order, and a refused one does not stop the
            ' rest. Example: a LogOn the agent declines plus a SetPresence gives True.
            For Each Item In RTS.RTS_Client_Config.UserSetting.Events.Where(Function(x) x.EventType = EventType)
                If Item.ExecuteEvent(RTS, Me, Ask) Then Done = True
            Next
            Return Done
        End Function
    End Class
End Namespace

Namespace WF.Server.Presence
    Public Class PresenceInfo
        ''' <summary>The SIP address the presence belongs to.</summary>
        Public DB_Key As String = ""
        Public State As String = ""
        Public Text As String = ""

        ''' <summary>A dot in the colour of the state; Nothing where it can't be drawn.</summary>
        <XmlIgnore()> Public ReadOnly Property Icon As Icon
            Get
                ' A new 16×16 icon is drawn on every read. States are compared ignoring case, and
                ' any other state, such as "Offline", is gray.
                Try
                    Dim C As Color = Color.Gray
                    Select Case State.ToUpper
                        Case "AVAILABLE" : C = Color.LimeGreen
                        Case "BUSY" : C = Color.Red
                        Case "AWAY" : C = Color.Orange
                    End Select
                    ' The bitmap and graphics are disposed on leaving. The icon is built from a
                    ' handle taken before that.
                    Using B As New Bitmap(16, 16), G = Graphics.FromImage(B)
                        G.FillEllipse(New SolidBrush(C), 1, 1, 14, 14)
                        Return Icon.FromHandle(B.GetHicon)
                    End Using
                Catch ex As Exception
                    ' Any drawing error gives Nothing instead of an exception.
                    Return Nothing
                End Try
            End Get
        End Property

        Public Function ShowInfo(ByVal Separator As String) As String
            ' Example: State "Busy", Text "Meeting" and Separator " - " give "Busy - Meeting". An
            ' empty Text gives just "Busy".
            Return State & If(String.IsNullOrEmpty(Text), "", Separator & Text)
        End Function
    End Class

    Public Class PresenceFunctions
        ''' <summary>
        ''' Sent as-is in SETPRESENCE and compared with the current state ignoring case.
        ''' </summary>
        Public Shared ReadOnly States As String() = {"Available", "Busy", "Away", "Offline"}

        ''' <summary>
        ''' Puts one entry per presence state into the menu (replacing those put there before);
        ''' a click sends the state to the server.
        ''' </summary>
        Public Shared Sub InsertPresenceMenu(ByVal Menu As ContextMenuStrip, ByVal QueueMonitor As RTS.Queue_Monitor, ByVal AtTop As Boolean, Optional ByVal Index As Integer = 0, Optional ByVal WithSeparator As Boolean = True)
            ' Entries are found by the Tag "Presence", separator included, so a repeated call
            ' first removes the old set. ToList copies them first, because the collection cannot
            ' change while it is being enumerated.
            For Each Old In Menu.Items.Cast(Of ToolStripItem).Where(Function(i) "Presence".Equals(i.Tag)).ToList
                Menu.Items.Remove(Old)
            Next
            ' Without a monitor the old entries are still removed, leaving no presence items.
            If QueueMonitor Is Nothing Then Exit Sub
            ' AtTop inserts at Index, otherwise at the end. Example: with AtTop False on 5 items,
            ' the states go to 5–8 and the separator to 9.
            Dim Pos = If(AtTop, Index, Menu.Items.Count)
            ' Needs TCP_Agent_Sender.TCP to be set. With no presence info yet, no entry is
            ' checked.
            Dim Current = If(TCP_Agent_Sender.TCP.RTS.PresenceInfo IsNot Nothing, TCP_Agent_Sender.TCP.RTS.PresenceInfo.State, "")
            For Each S In States
                ' A local per pass holds the state that this item's click sends.
                Dim State = S
                Dim Item As New ToolStripMenuItem(State, Nothing, Sub() TCP_Agent_Sender.TCP.RTS.SetPresence(State))
                Item.Tag = "Presence"
                Item.Checked = String.Equals(Current, State, StringComparison.OrdinalIgnoreCase)
                ' Pos grows after each insert, so the items keep the order of States.
                Menu.Items.Insert(Pos, Item)
                Pos += 1
            Next
            If WithSeparator Then Menu.Items.Insert(Pos, New ToolStripSeparator With {.Tag = "Presence"})
        End Sub
    End Class
End Namespace

Namespace WF.Server.CTI
    ''' <summary>The call-information pop-up: who calls or is called.</summary>
    Public Class Form_CallInfo
        Inherits Form

        ''' <summary>
        ''' The one pop-up shared by all calls.
        ''' </summary>
        Private Shared _Instance As Form_CallInfo
        Private LabelInfo As New Label With {.Dock = DockStyle.Fill, .Font = New Font("Arial", 12)}

        Public Sub New()
            Me.Size = New Size(320, 140)
            Me.TopMost = True
            Me.ShowInTaskbar = False
            Me.Controls.Add(LabelInfo)
        End Sub

        Public Shared ReadOnly Property SharedInstance As Form_CallInfo
            Get
                ' Makes a new pop-up when there is none or the last one was closed and so
                ' disposed.
                If _Instance Is Nothing OrElse _Instance.IsDisposed Then _Instance = New Form_CallInfo
                Return _Instance
            End Get
        End Property

        ''' <summary>011's call names the other party CallingNumber/CallingName in either direction.</summary>
        Public Overloads Sub Show(ByVal Owner As Form, ByVal CTI As SyteTra.TK.I_CTI, ByVal NewCall As SyteTra.TK.I_Call, ByVal Setting As USERS.CallPopUp_Setting)
            ' Incoming picks the title. Number and name fill the first and second lines either
            ' way.
            Me.Text = If(NewCall.Incoming, "Anruf von", "Anruf an")
            LabelInfo.Text = NewCall.CallingNumber & vbCrLf & NewCall.CallingName
            MyBase.Show()
        End Sub
    End Class
End Namespace

Namespace WF.Server.UMS
    Public Class UMSCall_PickUp
        ''' <summary>
        ''' SetUMSCommand parses these names from the server's text, ignoring case.
        ''' </summary>
        Public Enum PickUpCommands
            PickUp
            PickUpError
        End Enum
        Public Command As PickUpCommands
        Public CallID As String = ""
    End Class
End Namespace
