' Holds one contact's address, phone, mail and photo data as auto-implemented properties, with no
' logic of its own.
Imports System.Drawing

Public Class OutlookContact

    Public Property CustomerID() As String
    Public Property Company() As String
    Public Property FullName() As String
    Public Property Street() As String
    Public Property PostalCode() As String
    Public Property City() As String
    Public Property Country() As String
    Public Property Telephone() As String
    Public Property TelephoneCompany() As String
    Public Property Mobile() As String
    Public Property Homephone() As String
    Public Property Mail() As String
    Public Property Fax() As String
    Public Property FolderFullPath() As String
    Public Property Photo() As Image

    ''' <summary>
    ''' These two start as empty strings, while the other string properties start as Nothing.
    ''' </summary>
    Public Property SearchText() As String = ""
    Public Property SearchPhone() As String = ""

End Class
