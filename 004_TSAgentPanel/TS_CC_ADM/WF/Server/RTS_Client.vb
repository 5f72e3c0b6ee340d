Imports SyteTra

Namespace WF.Server.RTS

    ''' <summary>
    ''' The agent's session at the TS server. Methods named like server messages (LogOnError,
    ''' SetConfig, Set...) are called by TCP_Client through TCP_Handler as "RTS.&lt;name&gt;"; the
    ''' commands it sends are LOGON, SAVEUSERSETTING, SETPRESENCE, ACCEPTMEDIACONTACT and
    ''' GETUNREADJOURNAL.
    ''' </summary>
    Public Class RTS_Client

        ''' <summary>
        ''' Raised only on the automatic log-on. A handler can set Cancel to stop it.
        ''' </summary>
        Public Event BeforeLogOn(ByVal Sender As Object, ByVal e As BeforeLogOnEventArgs)
        Public Event CBWarningLevelReached(ByVal Sender As Object, ByVal e As CallBack.CBWarningLevelReachedEventArgs)
        Public Event ConfigChanged(ByVal Sender As Object)
        Public Event PresenceInfoChanged(ByVal Sender As Object, ByVal e As PresenceChangedEventArgs)
        Public Event Received_SearchResult(ByVal Sender As Object, ByVal e As Contact.SearchResult)
        Public Event Received_ServerInformation(ByVal Sender As Object, ByVal e As ServerInformation_EventArgs)
        Public Event Received_UMSCommand(ByVal Sender As Object, ByVal e As UMSCommand_EventArgs)
        Public Event ReceivedConversation(ByVal Sender As Object, ByVal Conversation As Global.TS_CC_ADM.WF.Server.Conversation.Conversation)
        Public Event SettingsClicked(ByVal Sender As Object, ByVal e As RequestClientSettingsEventArgs)
        Public Event ObjectClicked(ByVal Sender As Object, ByVal e As ObjectClicked_EventArgs)
        Public Event TCP_StateChange(ByVal Connected As Boolean)
        Public Event Want_MakeCall(ByVal Sender As Object, ByVal PhoneNumber As String, ByVal ProjectCode As String, ByVal CLI As String)
        Public Event Received_MediaContact(ByVal Sender As Object, ByVal e As MediaContact_EventArgs)

        Private _TCP As TCP_Handler
        ''' <summary>
        ''' True from SetConfig until LogOnError or a disconnect.
        ''' </summary>
        Private _LoggedOn As Boolean
        ''' <summary>
        ''' The last list from the server. Its count before replacement tells SetCallBacks whether
        ''' an item was added.
        ''' </summary>
        Private _CallBacks As New List(Of CallBack.CallBackItem)
        ''' <summary>
        ''' At most one journal request is pending, because CheckUnreadJournalItmesIn disposes the
        ''' previous timer.
        ''' </summary>
        Private _JournalTimer As Threading.Timer

        ''' <summary>Log on by itself when the connection is made (False: the log-on dialog calls LogOn).</summary>
        Public AutoLogOn As Boolean = True
        ''' <summary>
        ''' Defaults to the Windows user name; the log-on dialog overwrites it.
        ''' </summary>
        Public UserName As String = Environment.UserName
        Public Password As String = ""
        Public SIPAddress As String
        Public RTS_Client_Config As Client_Config
        Public UserEventManager As New Events.UserEventManager
        ''' <summary>
        ''' Keyed by queue Address and rebuilt on each SetConfig.
        ''' </summary>
        Public Queue_Monitors As New Dictionary(Of String, Queue_Monitor)
        ''' <summary>
        ''' The queue whose Address equals the agent's SIP address. It stays Nothing when none
        ''' matches.
        ''' </summary>
        Public myQueueMonitor As Queue_Monitor
        Public PresenceInfo As Presence.PresenceInfo
        Public ConversationManager As New Conversation.ConversationManager
        Public UnreadJournalItmes As New List(Of CallBack.JournalItem)
        Public MyMediaUser As Media.MediaUser
        ''' <summary>Calling numbers offered for outgoing calls; Nothing makes them be read again.</summary>
        Public CLIP_List As List(Of String)

        Public Sub New(ByVal TCP As TCP_Handler)
            _TCP = TCP
        End Sub

        ''' <summary>
        ''' Requires both an accepted log-on and a connected socket.
        ''' </summary>
        Public ReadOnly Property Connected As Boolean
            Get
                Return _LoggedOn AndAlso _TCP.Client IsNot Nothing AndAlso _TCP.Client.IsConnected
            End Get
        End Property

        Public ReadOnly Property myActiveQueueMonitor As Queue_Monitor
            Get
                Return myQueueMonitor
            End Get
        End Property

        ''' <summary>
        ''' Before a configuration arrives, each read returns a new default object, so changes made
        ''' to it are lost.
        ''' </summary>
        Public ReadOnly Property UserMainFormSettings As USERS.MainFormSettings
            Get
                If RTS_Client_Config Is Nothing Then Return New USERS.MainFormSettings
                Return RTS_Client_Config.UserSetting.MainFormSettings
            End Get
        End Property

        Public ReadOnly Property UserHotKeySetting As USERS.HotKeySetting
            Get
                If RTS_Client_Config Is Nothing Then Return New USERS.HotKeySetting
                Return RTS_Client_Config.UserSetting.HotKeySetting
            End Get
        End Property

        Friend Function Send(ByVal Command As String) As Boolean
            ' Returns False at once without a connection, without touching the client.
            If _TCP.Client Is Nothing OrElse Not _TCP.Client.IsConnected Then Return False
            Return _TCP.Client.Send(Command)
        End Function

#Region "Connection and log-on"
        Friend Sub OnConnected()
            ' Raised before log-on, so listeners learn of the connection first.
            RaiseEvent TCP_StateChange(True)
            If AutoLogOn Then
                Dim e As New BeforeLogOnEventArgs
                RaiseEvent BeforeLogOn(Me, e)
                ' LOGON is sent unless a handler cancels. With AutoLogOn False, the log-on dialog
                ' calls LogOn instead.
                If Not e.Cancel Then LogOn()
            End If
        End Sub

        Friend Sub OnDisconnected()
            ' Connected reads False from here until the next SetConfig.
            _LoggedOn = False
            RaiseEvent TCP_StateChange(False)
        End Sub

        Public Function LogOn() As Boolean
            Logging.TraceInformation("RTS LogOn " & UserName)
            ' Sends "LOGON user;password;machine". True only means the line was sent; the answer
            ' arrives later as SetConfig or LogOnError.
            Return Send("LOGON " & UserName & ";" & Password & ";" & Environment.MachineName)
        End Function

        ''' <summary>Server: the log-on was refused.</summary>
        Public Sub LogOnError(ByVal Sender As Object, ByVal Reason As String)
            _LoggedOn = False
            ' The log-on dialog shows Reason and lets the agent try again.
            RaiseEvent Received_ServerInformation(Me, New ServerInformation_EventArgs(ServerInformation_EventArgs.InfoTyps.LoginError, Reason))
        End Sub

        ''' <summary>Server: the log-on was accepted; this is the agent's configuration.</summary>
        Public Sub SetConfig(ByVal Sender As Object, ByVal Xml As String)
            ' Parsed first because every line below reads from it. Malformed XML throws here,
            ' before any state changes.
            RTS_Client_Config = FromXml(Of Client_Config)(Xml)
            DB.Global_Settings.MyUser = UserName
            SIPAddress = RTS_Client_Config.User.SIPAddress
            MyMediaUser = New Media.MediaUser With {.Id = RTS_Client_Config.User.AgentID}
            ' Old monitors are dropped. A queue with a repeated Address replaces the earlier one.
            Queue_Monitors.Clear()
            myQueueMonitor = Nothing
            For Each Q In RTS_Client_Config.Queues
                Dim QM As New Queue_Monitor With {.Queue = Q}
                Queue_Monitors(Q.Address) = QM
                ' Example: with the agent's SIP address "sip:a@x", the queue with that Address
                ' becomes myQueueMonitor.
                If Q.Address = SIPAddress Then myQueueMonitor = QM
            Next
            ' Set only after the monitors are built. ConfigChanged then follows, and TCPConnected
            ' closes the log-on dialog.
            _LoggedOn = True
            RaiseEvent ConfigChanged(Me)
            RaiseEvent Received_ServerInformation(Me, New ServerInformation_EventArgs(ServerInformation_EventArgs.InfoTyps.TCPConnected, ""))
        End Sub

        Public Sub Send_SaveUserSetting()
            If RTS_Client_Config Is Nothing Then Exit Sub
            ' Modified is cleared only when the send succeeds, so a failed save stays marked.
            If Send("SAVEUSERSETTING " & ToXml(RTS_Client_Config.UserSetting)) Then
                RTS_Client_Config.UserSetting.Modified = False
            End If
        End Sub
#End Region

#Region "Messages of the server"
        Public Sub SetSearchResult(ByVal Sender As Object, ByVal Xml As String)
            RaiseEvent Received_SearchResult(Me, FromXml(Of Contact.SearchResult)(Xml))
        End Sub

        Public Sub SetConversation(ByVal Sender As Object, ByVal Xml As String)
            Dim C = ConversationManager.Add(FromXml(Of Global.TS_CC_ADM.WF.Server.Conversation.Conversation)(Xml))
            RaiseEvent ReceivedConversation(Me, C)
        End Sub

        Public Sub SetMediaContact(ByVal Sender As Object, ByVal Xml As String)
            RaiseEvent Received_MediaContact(Me, New MediaContact_EventArgs(FromXml(Of Media.MediaContact)(Xml)))
        End Sub

        Public Sub SetPresenceInfo(ByVal Sender As Object, ByVal Xml As String)
            RaiseEvent PresenceInfoChanged(Me, New PresenceChangedEventArgs(FromXml(Of Presence.PresenceInfo)(Xml)))
        End Sub

        Public Sub SetCallBacks(ByVal Sender As Object, ByVal Xml As String)
            ' The old count is taken before replacement. Going from 3 to 4 items gives True;
            ' swapping one item for another at the same count gives False.
            Dim Before = _CallBacks.Count
            _CallBacks = FromXml(Of List(Of CallBack.CallBackItem))(Xml)
            CheckcallBacksForWarning(_CallBacks.Count > Before)
        End Sub

        Public Sub SetUnreadJournal(ByVal Sender As Object, ByVal Xml As String)
            UnreadJournalItmes = FromXml(Of List(Of CallBack.JournalItem))(Xml)
            ' Refreshes the warning with the new journal without flagging an added callback.
            CheckcallBacksForWarning(False)
        End Sub

        Public Sub SetUMSCommand(ByVal Sender As Object, ByVal Command As String, ByVal CallID As String)
            Dim PickUp As New UMS.UMSCall_PickUp With {.CallID = CallID}
            ' Parsing ignores case, so "pickup" gives PickUp. A name that is not a member makes
            ' Enum.Parse throw an ArgumentException.
            PickUp.Command = CType([Enum].Parse(GetType(UMS.UMSCall_PickUp.PickUpCommands), Command, True), UMS.UMSCall_PickUp.PickUpCommands)
            RaiseEvent Received_UMSCommand(Me, New UMSCommand_EventArgs With {.UMSCommand = PickUp})
        End Sub

        Public Sub ClickObject(ByVal Sender As Object, ByVal Command As String)
            Dim e As New ObjectClicked_EventArgs
            ' Parsed the same way: case is ignored, and an unknown name throws.
            e.Command = CType([Enum].Parse(GetType(ObjectClicked_EventArgs.ObjectClicked), Command, True), ObjectClicked_EventArgs.ObjectClicked)
            RaiseEvent ObjectClicked(Me, e)
        End Sub

        ''' <summary>Server: opens the settings dialog on the page Page names by its node's type (UserSetting, About); none selects the first.</summary>
        Public Sub ClickSettings(ByVal Sender As Object, Optional ByVal Page As String = "")
            Dim e As New RequestClientSettingsEventArgs
            ' A blank or all-space Page selects nothing, and the dialog starts on its first page.
            If Page.Trim <> "" Then
                ' Searches every loaded assembly for a concrete type with that simple name that
                ' implements the bindable-node interface. The first one found is created with its
                ' parameterless constructor.
                For Each A In AppDomain.CurrentDomain.GetAssemblies
                    Try
                        Dim T = A.GetTypes.FirstOrDefault(Function(x) x.Name = Page.Trim AndAlso Not x.IsAbstract AndAlso GetType(Tree.I_TreeNodeBindable).IsAssignableFrom(x))
                        ' Exit For stops at the first match, for example the type named "About".
                        If T IsNot Nothing Then e.SelectedSettings = CType(Activator.CreateInstance(T), Tree.I_TreeNodeBindable) : Exit For
                    Catch ex As Exception
                        ' An assembly whose types can't all be loaded holds no settings page.
                    End Try
                Next
            End If
            ' Raised even when no type matched, with SelectedSettings left Nothing.
            RaiseEvent SettingsClicked(Me, e)
        End Sub
#End Region

        ''' <summary>A control of the panel asks for a call (a number clicked in a contact).</summary>
        Public Sub MakeCall(ByVal Sender As Object, ByVal PhoneNumber As String, ByVal ProjectCode As String, ByVal CLI As String)
            ' Only raises the event, passing on the caller's Sender rather than this client.
            RaiseEvent Want_MakeCall(Sender, PhoneNumber, ProjectCode, CLI)
        End Sub

        Public Sub SetPresence(ByVal State As String)
            ' The send result is not returned. Without a connection nothing is sent.
            Send("SETPRESENCE " & State)
        End Sub

        ''' <summary>Asks the server for the unread journal entries after the given milliseconds.</summary>
        Public Sub CheckUnreadJournalItmesIn(ByVal Milliseconds As Integer)
            ' Disposing the old timer drops a pending request. Example: calls with 5000 and then
            ' 1000 send one GETUNREADJOURNAL, 1000 ms after the second call.
            If _JournalTimer IsNot Nothing Then _JournalTimer.Dispose()
            ' One-shot because of the infinite period. The callback runs on a thread-pool thread.
            _JournalTimer = New Threading.Timer(Sub(s) Send("GETUNREADJOURNAL"), Nothing, Milliseconds, Threading.Timeout.Infinite)
        End Sub

        ''' <summary>Raises CBWarningLevelReached with the callbacks that are due.</summary>
        Public Sub CheckcallBacksForWarning(ByVal CallBackItemWasAdded As Boolean)
            Dim e As New CallBack.CBWarningLevelReachedEventArgs
            ' Due means DueTime at or before now; callbacks in the future are left out.
            e.ListOfWarningCallBacks = _CallBacks.Where(Function(c) c.DueTime <= Now).ToList
            e.CallBackItemWasAdded = CallBackItemWasAdded
            ' Without a configuration the interval stays 0.
            If RTS_Client_Config IsNot Nothing Then e.PopUpIntervall = RTS_Client_Config.CallBackPopUpIntervall
            RaiseEvent CBWarningLevelReached(Me, e)
        End Sub

        Public Function IsMyMediaUser(ByVal Agent As String) As Boolean
            ' Compares ignoring case and gives False before SetConfig has set MyMediaUser.
            Return MyMediaUser IsNot Nothing AndAlso String.Equals(MyMediaUser.Id, Agent, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class BeforeLogOnEventArgs
        Inherits EventArgs
        Public Cancel As Boolean
    End Class

    Public Class ServerInformation_EventArgs
        Inherits EventArgs
        Enum InfoTyps
            LoginError
            TCPConnected
        End Enum
        Public InfoType As InfoTyps
        Public Info As String
        Public Sub New(ByVal InfoType As InfoTyps, ByVal Info As String)
            Me.InfoType = InfoType
            Me.Info = Info
        End Sub
    End Class

    Public Class UMSCommand_EventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Typed Object; SetUMSCommand puts a UMSCall_PickUp here.
        ''' </summary>
        Public UMSCommand As Object
    End Class

    Public Class ObjectClicked_EventArgs
        Inherits EventArgs
        Enum ObjectClicked
            Show
            ShowJournal
        End Enum
        Public Command As ObjectClicked
    End Class

    Public Class PresenceChangedEventArgs
        Inherits EventArgs
        Public PresenceInfo As Presence.PresenceInfo
        Public Sub New(ByVal PresenceInfo As Presence.PresenceInfo)
            Me.PresenceInfo = PresenceInfo
        End Sub
    End Class

    Public Class RequestClientSettingsEventArgs
        Inherits EventArgs
        ''' <summary>The settings node to select; Nothing selects the first.</summary>
        Public SelectedSettings As SyteTra.Tree.I_TreeNodeBindable
    End Class

    Public Class MediaContact_EventArgs
        Inherits EventArgs
        Public MediaContact As Media.MediaContact
        Public Sub New(ByVal MediaContact As Media.MediaContact)
            Me.MediaContact = MediaContact
        End Sub
    End Class

End Namespace
