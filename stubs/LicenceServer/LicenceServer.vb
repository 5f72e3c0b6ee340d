' Stand-in for the licence (activation) server that 011's LicenseManager asks over HTTP
' ("?licenseRequest=<key>" and "?licenseFileRequest=<key>" behind LicenceServerUri1/2).
' It always refuses: every request is logged and answered with an empty validation code and no
' licence file, so no activation can pass. It makes no key.
' Usage: mono LicenceServer.exe [port]        (port 8088; serves http://127.0.0.1:<port>/LicenseV1/)
Imports System.Net
Imports System.Text

Public Class LicenceServer
    Implements IDisposable

    Private ReadOnly Listener As New HttpListener
    ''' <summary>The query strings received, in order.</summary>
    Public ReadOnly Requests As New List(Of String)
    Public ReadOnly Property Uri As String

    Public Sub New(Port As Integer)
        Uri = "http://127.0.0.1:" & Port & "/LicenseV1/"
        Listener.Prefixes.Add(Uri)
        Listener.Start()
        Listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(Result As IAsyncResult)
        Dim Context As HttpListenerContext
        Try
            Context = Listener.EndGetContext(Result)
            Listener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            Exit Sub
        End Try
        SyncLock Requests
            Requests.Add(Context.Request.Url.Query)
        End SyncLock
        Console.WriteLine("refused: " & Context.Request.Url.Query)
        Context.Response.StatusCode = 200
        Context.Response.ContentLength64 = 0
        Context.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Close()
    End Sub

    Shared Sub Main(Args As String())
        Using Server As New LicenceServer(If(Args.Length > 0, CInt(Args(0)), 8088))
            Console.WriteLine("Licence server stand-in (refuses all) on " & Server.Uri & " - Enter ends.")
            Console.ReadLine()
        End Using
    End Sub
End Class
