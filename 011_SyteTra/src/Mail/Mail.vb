' Declares the contracts for a mail subsystem: a message with its attachments, a store, a viewer
' and a sending client. I_Mail is the value that I_MailStore, I_Viewer and I_Client all take.
' Save, Delete, Display, Close and every client action return an Exception rather than a status
' flag, so callers read failure from the return value.
Imports System.Net
Imports System.Net.Mail


Namespace Mail

    Public Interface I_Attachment
        Property FileName As String
        Property Name As String
    End Interface

    Public Interface I_Mail

#Region "Properties"
        Enum ContentTypes
            TEXT
            HTML
            MULTIPART
        End Enum
        Enum Priorties
            Low
            Normal
            High
        End Enum
        Enum MessageTransportTypes
            EMAIL
            FAX
            SMS
            VOICE
        End Enum
        ''' <summary>
        ''' A Flags enum with power-of-two values, so directions combine: Inbound Or Replied gives
        ''' 5.
        ''' </summary>
        <FlagsAttribute()> _
        Enum Directions
            Inbound = 1
            Outbound = 2
            Replied = 4
            Forwared = 8
        End Enum

        ''' <summary>
        ''' From and From_Address, and likewise TO, CC and BCC, each give one address field in two
        ''' forms: a plain string and a MailAddress or MailAddressCollection.
        ''' </summary>
        Property From() As String
        Property From_Address As MailAddress
        Property [TO]() As String
        Property TO_Collection() As MailAddressCollection
        Property CC() As String
        Property CC_Collection() As MailAddressCollection
        Property BCC() As String
        Property BCC_Collection() As MailAddressCollection
        Property Subject As String

        Property Body As String

        Property BodyHTML As String
        Property Attachments As List(Of I_Attachment)

        Property Header() As String

        ''' <summary>
        ''' Header holds the header as one string, while Headers holds name/value pairs, where one
        ''' name can carry several values.
        ''' </summary>
        Property Headers() As Collections.Specialized.NameValueCollection

        Property BodyEncoding As Text.Encoding
        Property SubjectEncoding As Text.Encoding
        Property MeassageID As String



        Property Priority As Priorties
        Property MessageTransportType As MessageTransportTypes
        Property ContentType() As ContentTypes

        ReadOnly Property Direction As Directions

        ReadOnly Property Time_Created As Date
        ReadOnly Property Time_LastModification As Date
        ReadOnly Property Time_Sent As Date
        ReadOnly Property Time_Received As Date


#End Region
    End Interface

    Public Interface I_MailStore
        Function GetMail(ByVal ID As String, ByVal StoredID As String) As I_Mail

        Function FindMails(ByVal SearchSting As String) As I_Mail()
        Function Save(ByVal Mail As I_Mail) As Exception
        Function Delete(ByVal Mail As I_Mail) As Exception
    End Interface

    Public Interface I_Viewer
        Enum CloseOptions
            Discard
            Save
            AskBevoreSave
        End Enum

        Function Display(ByVal Mail As I_Mail) As Exception
        Function Close(ByVal Mail As I_Mail, ByVal Options As CloseOptions) As Exception
    End Interface

    Public Interface I_Client

        Property Server As String
        Property Port As Integer
        ''' <summary>
        ''' Credentials is an ICredentialsByHost, so a credential can be chosen per host, port and
        ''' authentication type.
        ''' </summary>
        Property Credentials As ICredentialsByHost

        ''' <summary>
        ''' Return nothing if successfull and an exeption if it failed
        ''' </summary>
        ''' <param name="Mail"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Send(ByVal Mail As I_Mail) As Exception
        ''' <summary>
        ''' Forward, Reply and ReplyAll have the same Exception return type as Send, so callers test
        ''' them the same way.
        ''' </summary>
        Function Forward(ByVal Mail As I_Mail) As Exception
        Function Reply(ByVal Mail As I_Mail) As Exception
        Function ReplyAll(ByVal Mail As I_Mail) As Exception
    End Interface

End Namespace
