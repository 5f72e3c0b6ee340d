' Describes one withdraw cause: its text, IDs, project, outbound permission, work-time flag and a
' background colour stored as Integer.
Namespace TK
    Public Interface I_WithdrawCause

#Region " Properties "

        Property Text() As String
        Property ID() As String
        Property TK_ID() As String
        Property ProjektID() As Integer
        Property AllowOutbound() As Boolean
        Property AdditionalInfoType() As Integer
        Property IsWorkTime() As Boolean
        Property BackColor() As Integer

#End Region

    End Interface
End Namespace
