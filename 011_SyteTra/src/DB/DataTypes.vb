' Holds one data type's ID, name, display text and fixed-length flag, all filled in by its
' constructor.
Namespace DB
Public Class DataTypes
    Public Property ID As Integer
    Public Property Name As String
    Public Property Text As String
    Public Property LengthIsFix As Boolean
    Public Sub New(ByVal ID As Integer, ByVal Name As String, ByVal Text As String, ByVal LengthIsFix As Boolean)
        Me.ID = ID
        Me.Name = Name
        ' An empty or Nothing text falls back to the name, so Text is empty only when Name is too.
        If Text = "" Then
            Me.Text = Name
        Else
            Me.Text = Text
        End If
        Me.LengthIsFix = LengthIsFix
    End Sub
End Class
End Namespace
