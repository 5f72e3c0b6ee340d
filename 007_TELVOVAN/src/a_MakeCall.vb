' Holds the phone number for a call to be placed.
Imports TELVOVAN.PL

Public Class a_MakeCall
    Public PhoneNumber As String

    Sub New(ByVal PhoneNumber As String)
        Me.PhoneNumber = PhoneNumber
    End Sub
End Class
