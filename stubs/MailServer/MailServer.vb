' Stand-in for a mail server (SMTP) on 127.0.0.1, for 011's SMTP.SendMail (System.Net.Mail.SmtpClient).
' It speaks the plain SMTP dialogue (HELO/EHLO, MAIL FROM, RCPT TO, DATA, QUIT) and
' stores each message it accepts as <n>.eml in its mail folder; it relays nothing.
' Usage: mono MailServer.exe [port] [folder]   (port 2525, folder "mail" beside the exe)
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class MailServer
    Implements IDisposable

    Private ReadOnly Listener As TcpListener
    Public ReadOnly Folder As String
    Private Count As Integer

    Public ReadOnly Property Port As Integer
        Get
            Return CType(Listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>Port 0 takes a free port.</summary>
    Public Sub New(Port As Integer, Folder As String)
        Me.Folder = Folder
        Directory.CreateDirectory(Folder)
        Count = Directory.GetFiles(Folder, "*.eml").Length
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Dim T As New Thread(AddressOf Accept) With {.IsBackground = True}
        T.Start()
    End Sub

    Private Sub Accept()
        Try
            Do
                Dim Client = Listener.AcceptTcpClient()
                Dim T As New Thread(Sub() Serve(Client)) With {.IsBackground = True}
                T.Start()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Serve(Client As TcpClient)
        Using Client
            Dim Stream = Client.GetStream
            Dim Reader As New StreamReader(Stream, Encoding.ASCII)
            Dim Writer As New StreamWriter(Stream, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim From As String = Nothing
            Dim Recipients As New List(Of String)
            Writer.WriteLine("220 127.0.0.1 SMTP stand-in ready")
            Do
                Dim Line = Reader.ReadLine()
                If Line Is Nothing Then Exit Do
                Dim Verb = Line.Split(" "c)(0).ToUpperInvariant
                Select Case Verb
                    ' EHLO gets a single 250 line that lists no extensions, so no AUTH, STARTTLS
                    ' or SIZE is offered, unlike an ESMTP server that supports them and lists them
                    ' in further 250- lines.
                    Case "HELO", "EHLO" : Writer.WriteLine("250 127.0.0.1")
                    Case "MAIL" : From = Line.Substring(Line.IndexOf(":"c) + 1).Trim : Recipients.Clear() : Writer.WriteLine("250 OK")
                    Case "RCPT"
                        If From Is Nothing Then
                            Writer.WriteLine("503 MAIL first")
                        Else
                            Recipients.Add(Line.Substring(Line.IndexOf(":"c) + 1).Trim) : Writer.WriteLine("250 OK")
                        End If
                    Case "DATA"
                        If Recipients.Count = 0 Then Writer.WriteLine("554 no valid recipients") : Continue Do
                        Writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                        Dim Text As New StringBuilder
                        Text.AppendLine("X-Envelope-From: " & From)
                        For Each R In Recipients
                            Text.AppendLine("X-Envelope-To: " & R)
                        Next
                        Do
                            Dim DataLine = Reader.ReadLine()
                            If DataLine Is Nothing OrElse DataLine = "." Then Exit Do
                            If DataLine.StartsWith("..") Then DataLine = DataLine.Substring(1)
                            Text.AppendLine(DataLine)
                        Loop
                        Dim N = Interlocked.Increment(Count)
                        File.WriteAllText(Path.Combine(Folder, N & ".eml"), Text.ToString)
                        From = Nothing : Recipients.Clear()
                        Writer.WriteLine("250 OK stored as " & N)
                    Case "QUIT" : Writer.WriteLine("221 Bye") : Exit Do
                    ' RSET and NOOP land here and get 502, although an SMTP server must answer
                    ' both with 250.
                    Case Else : Writer.WriteLine("502 Command not implemented")
                End Select
            Loop
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Stop()
    End Sub

    Shared Sub Main(Args As String())
        Dim Folder = If(Args.Length > 1, Args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mail"))
        Using Server As New MailServer(If(Args.Length > 0, CInt(Args(0)), 2525), Folder)
            Console.WriteLine("Mail server stand-in on 127.0.0.1:" & Server.Port & ", mail in " & Folder & " - Enter ends.")
            Console.ReadLine()
        End Using
    End Sub
End Class
