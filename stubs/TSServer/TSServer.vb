' Stand-in for the TS server (the contact-centre server the agent panel logs on to). It speaks
' the panel's protocol (TS_CC_ADM.TCP_Handler / RTS_Client): NUL-terminated lines, commands
' "NAME p1;p2" and "NAME <?xml ...>". It answers from the files in its data folder:
'   users.txt         user;password per line (a wrong password is refused)
'   agents/<user>.xml the agent's configuration (RTS.SetConfig)
'   contacts.txt      name;company;number, searched by SEARCH text[;search type]
'   journal.txt       user;text, the unread journal entries (GETUNREADJOURNAL)
'   callbacks.txt     user;name;number;minutes from now
' Lines typed on its console push messages to every panel logged on:
'   chat <partner> <text> | media|automedia <from> <subject> | click Show|ShowJournal
'   settings [page]   (the settings dialog, on the page named by its node's type: UserSetting, About)
'   ums PickUp|PickUpError <callid> | callbacks [clear]   (sends callbacks.txt again, or none)
'   search <text> [type]   (a search's result the panel did not ask for; type Contact (default),
'                          Phone, SuggestNumbers, FaxComplExt or HistoryResult)
' Usage: mono TSServer.exe [port] [datafolder]     (port 8999, data beside the exe)
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.SecurityElement
Imports System.Text

Module TSServer
    Private DataDir As String
    Private ReadOnly Sessions As New List(Of Session)
    Private ReadOnly SavedSettings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The media contacts offered, by id: from;subject.</summary>
    Private ReadOnly Offered As New Dictionary(Of String, String())

    Class Session
        Public Client As TcpClient
        Public User As String
        Public SIP As String

        Public Sub Send(ByVal Message As String)
            Dim B = Encoding.UTF8.GetBytes(Message & vbCrLf & vbNullChar)
            SyncLock Me
                Client.GetStream.Write(B, 0, B.Length)
            End SyncLock
            Console.WriteLine("--> " & User & ": " & Left(Message, 120))
        End Sub
    End Class

    Sub Main(ByVal Args As String())
        Dim Port = If(Args.Length > 0, CInt(Args(0)), 8999)
        DataDir = If(Args.Length > 1, Args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("TS server stand-in on 127.0.0.1:" & Port & ", data " & DataDir)
        Dim T As New Threading.Thread(AddressOf ReadConsole) With {.IsBackground = True}
        T.Start()
        Do
            Dim S As New Session With {.Client = Listener.AcceptTcpClient}
            Dim R As New Threading.Thread(Sub() Receive(S)) With {.IsBackground = True}
            R.Start()
        Loop
    End Sub

    Private Sub Receive(ByVal S As Session)
        Dim Buffer(8191) As Byte
        Dim Pending As New List(Of Byte)
        Try
            Dim Stream = S.Client.GetStream
            Do
                Dim N = Stream.Read(Buffer, 0, Buffer.Length)
                If N <= 0 Then Exit Do
                For i = 0 To N - 1
                    If Buffer(i) = 0 Then
                        Dim Line = Encoding.UTF8.GetString(Pending.ToArray).Trim
                        Pending.Clear()
                        If Line <> "" Then Handle(S, Line)
                    Else
                        Pending.Add(Buffer(i))
                    End If
                Next
            Loop
        Catch ex As Exception
            Console.WriteLine("Session ended: " & ex.Message)
        End Try
        SyncLock Sessions
            Sessions.Remove(S)
        End SyncLock
        S.Client.Close()
    End Sub

    Private Sub Handle(ByVal S As Session, ByVal Line As String)
        Console.WriteLine("<-- " & S.User & ": " & Left(Line, 120))
        Dim P = Line.IndexOf(" "c)
        Dim Command = If(P < 0, Line, Line.Substring(0, P)).ToUpper
        Dim Rest = If(P < 0, "", Line.Substring(P + 1))
        Dim Parts = Rest.Split(";"c)
        Select Case Command
            Case "HELLO"
                S.Send("ImHERE")
            Case "LOGON"
                LogOn(S, Parts(0), If(Parts.Length > 1, Parts(1), ""))
            Case "SAVEUSERSETTING"
                If S.User IsNot Nothing Then SavedSettings(S.User) = Rest
            Case "SETPRESENCE"
                If S.User IsNot Nothing Then SendPresence(S, Rest)
            Case "SEARCH"
                Search(S, Parts(0), If(Parts.Length > 1, Parts(1), "Contact"))
            Case "GETUNREADJOURNAL"
                If S.User IsNot Nothing Then SendJournal(S)
            Case "ACCEPTMEDIACONTACT"
                Dim M As String() = Nothing
                If Not Offered.TryGetValue(Parts(0), M) Then M = New String() {"", ""}
                S.Send("RTS.SetMediaContact " & MediaXml(Parts(0), "Connected", If(Parts.Length > 1, Parts(1), ""), False, M(0), M(1)))
        End Select
    End Sub

    Private Function DataLines(ByVal File As String) As IEnumerable(Of String())
        Dim F = Path.Combine(DataDir, File)
        If Not IO.File.Exists(F) Then Return New List(Of String())
        Return IO.File.ReadAllLines(F).Where(Function(l) l.Trim <> "" AndAlso Not l.StartsWith("#")).Select(Function(l) l.Split(";"c))
    End Function

    Private Sub LogOn(ByVal S As Session, ByVal User As String, ByVal Password As String)
        Dim U = DataLines("users.txt").FirstOrDefault(Function(x) String.Equals(x(0), User, StringComparison.OrdinalIgnoreCase))
        Dim ConfigFile = Path.Combine(DataDir, "agents", User & ".xml")
        If U Is Nothing OrElse U(1) <> Password OrElse Not File.Exists(ConfigFile) Then
            S.Send("RTS.LogOnError Benutzer oder Passwort falsch")
            Return
        End If
        Dim Doc As New Xml.XmlDocument
        Doc.Load(ConfigFile)
        If SavedSettings.ContainsKey(User) Then
            Dim Saved As New Xml.XmlDocument
            Saved.LoadXml(SavedSettings(User))
            Dim Old = Doc.DocumentElement.SelectSingleNode("UserSetting")
            Doc.DocumentElement.ReplaceChild(Doc.ImportNode(Saved.DocumentElement, True), Old)
        End If
        S.User = U(0)
        S.SIP = Doc.DocumentElement.SelectSingleNode("User/SIPAddress").InnerText
        SyncLock Sessions
            If Not Sessions.Contains(S) Then Sessions.Add(S)
        End SyncLock
        S.Send("RTS.SetConfig " & Doc.OuterXml)
        SendPresence(S, "Available")
        SendCallBacks(S, False)
    End Sub

    ''' <summary>The agent's callbacks from callbacks.txt (Clear: none, as when all are done).</summary>
    Private Sub SendCallBacks(ByVal S As Session, ByVal Clear As Boolean)
        Dim CallBacks = DataLines("callbacks.txt").Where(Function(x) Not Clear AndAlso String.Equals(x(0), S.User, StringComparison.OrdinalIgnoreCase)).
            Select(Function(x) "<CallBackItem><Name>" & Escape(x(1)) & "</Name><PhoneNumber>" & Escape(x(2)) & "</PhoneNumber><DueTime>" & Now.AddMinutes(CInt(x(3))).ToString("s") & "</DueTime></CallBackItem>")
        S.Send("RTS.SetCallBacks <?xml version=""1.0""?><ArrayOfCallBackItem>" & String.Join("", CallBacks) & "</ArrayOfCallBackItem>")
    End Sub

    Private Sub SendPresence(ByVal S As Session, ByVal State As String)
        S.Send("RTS.SetPresenceInfo <?xml version=""1.0""?><PresenceInfo><DB_Key>" & Escape(S.SIP) & "</DB_Key><State>" & Escape(State) & "</State></PresenceInfo>")
    End Sub

    Private Sub Search(ByVal S As Session, ByVal Text As String, ByVal SearchType As String)
        Dim Found = DataLines("contacts.txt").Where(Function(c) c.Any(Function(f) f.IndexOf(Text.Trim, StringComparison.OrdinalIgnoreCase) >= 0)).
            Select(Function(c) "<Contact><Name>" & Escape(c(0)) & "</Name><Company>" & Escape(c(1)) & "</Company><Telephone>" & Escape(c(2)) & "</Telephone></Contact>")
        S.Send("RTS.SetSearchResult <?xml version=""1.0""?><SearchResult><SearchType>" & Escape(SearchType) & "</SearchType><DB_Key>1</DB_Key><Contacts>" & String.Join("", Found) & "</Contacts></SearchResult>")
    End Sub

    Private Sub SendJournal(ByVal S As Session)
        Dim Items = DataLines("journal.txt").Where(Function(x) String.Equals(x(0), S.User, StringComparison.OrdinalIgnoreCase)).
            Select(Function(x) "<JournalItem><Text>" & Escape(x(1)) & "</Text></JournalItem>")
        S.Send("RTS.SetUnreadJournal <?xml version=""1.0""?><ArrayOfJournalItem>" & String.Join("", Items) & "</ArrayOfJournalItem>")
    End Sub

    Private Function MediaXml(ByVal Id As String, ByVal State As String, ByVal Agent As String, ByVal AutoAccept As Boolean, ByVal From As String, ByVal Subject As String) As String
        Return "<?xml version=""1.0""?><MediaContact><Id>" & Escape(Id) & "</Id><State>" & State & "</State><AssignedAgent>" & Escape(Agent) & "</AssignedAgent><AutoAccept>" & AutoAccept.ToString.ToLower & "</AutoAccept><From>" & Escape(From) & "</From><Subject>" & Escape(Subject) & "</Subject></MediaContact>"
    End Function

    ''' <summary>Console lines push a message to every panel logged on.</summary>
    Private Sub ReadConsole()
        Dim Count As Integer = 0
        Do
            Dim Line = Console.ReadLine
            If Line Is Nothing Then Exit Sub
            Dim W = Line.Split(New Char() {" "c}, 3)
            Count += 1
            SyncLock Sessions
                For Each S In Sessions
                    Select Case W(0).ToLower
                        Case "chat"
                            S.Send("RTS.SetConversation <?xml version=""1.0""?><Conversation><Id>chat" & W(1) & "</Id><Partner>" & Escape(W(1)) & "</Partner><Messages><string>" & Escape(W(1) & ": " & W(2)) & "</string></Messages></Conversation>")
                        Case "media", "automedia"
                            Offered("m" & Count) = New String() {W(1), W(2)}
                            S.Send("RTS.SetMediaContact " & MediaXml("m" & Count, "Dialing", Doc_AgentID(S), W(0).ToLower = "automedia", W(1), W(2)))
                        Case "callbacks"
                            SendCallBacks(S, W.Length > 1 AndAlso W(1).ToLower = "clear")
                        Case "click"
                            S.Send("RTS.ClickObject " & W(1))
                        Case "settings"
                            S.Send("RTS.ClickSettings" & If(W.Length > 1, " " & W(1), ""))
                        Case "ums"
                            S.Send("RTS.SetUMSCommand " & W(1) & ";" & W(2))
                        Case "search"
                            Search(S, W(1), If(W.Length > 2, W(2).Trim, "Contact"))
                    End Select
                Next
            End SyncLock
        Loop
    End Sub

    Private Function Doc_AgentID(ByVal S As Session) As String
        Dim Doc As New Xml.XmlDocument
        Doc.Load(Path.Combine(DataDir, "agents", S.User & ".xml"))
        Return Doc.DocumentElement.SelectSingleNode("User/AgentID").InnerText
    End Function
End Module
