' Sends one e-mail through an SMTP server and reports the outcome as a Boolean instead of
' throwing. SendMail checks the required fields and builds a MailMessage from recipient lists,
' existing attachment files and optional headers. It then configures an SmtpClient with the chosen
' credentials and SSL setting, sends the message, and disposes both objects on the success and the
' failure path.
Imports System
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.IO

Public Class SMTP
    ''' <summary>
    ''' None leaves the client without credentials. Default uses the process's network credentials.
    ''' User uses the given account. Auto picks between those two depending on whether an account
    ''' name was given.
    ''' </summary>
    Public Enum AuthenticationMethods
        None
        [Default]
        User
        Auto
    End Enum


    ''' <summary>
    ''' Accepts a server certificate only when the platform reported no policy errors at all.
    ''' </summary>
    Private Shared Function CertificateValidationCallBack(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    Public Shared Function SendMail(ByVal ServerName As String, _
                                    ByVal ServerPort As Integer, _
                                    ByVal AuthenticationMethod As SMTP.AuthenticationMethods, _
                                    ByVal UserAccount As String, _
                                    ByVal UserPassword As String, _
                                    ByVal From As String, _
                                    ByVal [TO] As String, _
                                    ByVal CC As String, _
                                    ByVal BCC As String, _
                                    ByVal Subject As String, _
                                    ByVal Body As String, _
                                    ByVal Attachments As List(Of String), _
                                    ByVal IsBodyHtml As Boolean, _
                                    Optional ByVal UserDefinedHeaders As Dictionary(Of String, String) = Nothing, _
                                    Optional ByVal EnableSsl As Boolean = False) As Boolean

        Dim Mail As MailMessage = Nothing
        Dim SMTP As SmtpClient = Nothing

        Try
            ' The checks run in this order, and the first empty value among server, sender and
            ' recipient ends the call with False before any object is created.
            If (ServerName = "") Then
                Logging.TraceWarning("Es wurde kein SMTP Server angegeben!")
                Return False
            End If

            If (From = "") Then
                Logging.TraceWarning("Es wurde kein SMTP FROM angegeben!")
                Return False
            End If

            If ([TO] = "") Then
                Logging.TraceWarning("Es wurde kein SMTP TO angegeben!")
                Return False
            End If

            Logging.TraceInformation("Sende E-Mail via SMTP: " & Body)

            Mail = New MailMessage()
            Mail.From = New MailAddress(From)
            Mail.Subject = Subject
            ' Every CR LF pair in the body is reduced to a single CR before sending.
            Mail.Body = Body.Replace(vbCrLf, vbCr)
            Mail.IsBodyHtml = IsBodyHtml

            [TO] = Replace([TO], ";", ",")
            CC = Replace(CC, ";", ",")
            BCC = Replace(BCC, ";", ",")

            If [TO] <> "" Then
                Mail.To.Add([TO])
            End If

            If CC <> "" Then
                Mail.CC.Add(CC)
            End If

            If BCC <> "" Then
                Mail.Bcc.Add(BCC)
            End If

            If (Attachments IsNot Nothing) Then
                ' Empty entries and paths that do not name an existing file are skipped silently,
                ' and the mail is still sent without them.
                For Each Attachment As String In Attachments
                    If Attachment <> "" Then
                        Dim AttFile As FileInfo = New FileInfo(Attachment)
                        If AttFile.Exists Then
                            Mail.Attachments.Add(New System.Net.Mail.Attachment(Attachment))
                        End If
                    End If
                Next
            End If

            If (UserDefinedHeaders IsNot Nothing) Then
                Dim sKey As String
                For Each sKey In UserDefinedHeaders.Keys
                    Mail.Headers.Add(sKey, UserDefinedHeaders.Item(sKey).ToString)
                Next
            End If

            SMTP = New SmtpClient(ServerName, ServerPort)
            SMTP.EnableSsl = EnableSsl
            SMTP.DeliveryMethod = SmtpDeliveryMethod.Network

            Select Case AuthenticationMethod
                Case AuthenticationMethods.Default
                    SMTP.Credentials = CredentialCache.DefaultNetworkCredentials
                Case AuthenticationMethods.User
                    SMTP.Credentials = New System.Net.NetworkCredential(UserAccount, UserPassword)
                Case AuthenticationMethods.Auto
                    If (UserAccount = "") Then
                        SMTP.Credentials = CredentialCache.DefaultNetworkCredentials
                    Else
                        SMTP.Credentials = New System.Net.NetworkCredential(UserAccount, UserPassword)
                    End If
            End Select

            ' The timeout is in milliseconds, so a send may block for up to 20 seconds.
            SMTP.Timeout = 20000

            If (EnableSsl = True) Then
                ' The callback is set on ServicePointManager, which is process-wide, so it stays
                ' in effect for later connections of the whole process and not only for this
                ' client.
                ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallBack
            End If

            SMTP.Send(Mail)

            Logging.TraceInformation("E_Mail an " & [TO] & " gesendet")

            If Not Mail Is Nothing Then
                Mail.Dispose()
            End If
            SMTP.Dispose()
            Return True

        Catch ex As Exception
            ' Any failure, including an address rejected by the MailAddress constructor, is logged
            ' as a warning and turned into False after disposing whatever was created.
            Logging.TraceWarning("Fehler beim Mailversand ", ex)
            If Not SMTP Is Nothing Then
                SMTP.Dispose()
            End If
            If Not Mail Is Nothing Then
                Mail.Dispose()
            End If
            Return False
        End Try


    End Function


End Class
