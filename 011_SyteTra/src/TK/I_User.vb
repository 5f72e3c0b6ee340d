' Describes the agent: read-only identity and team, plus writable phone set, headset, project,
' campaign and client details. UserValuesChanged is the single event here and passes only the
' sender.
Namespace TK
    Public Interface I_User

#Region " Properties "

        ReadOnly Property UserId() As String
        ReadOnly Property UserName() As String
        ReadOnly Property LoggedTeam() As String

        Property ProACDPhoneSet() As String
        Property Headset() As Boolean
        Property ProjectID() As String
        Property ProjectName() As String
        Property CampaignID() As String
        Property CampaignName() As String
        Property LevelGroupID() As String
        Property LevelID() As String
        Property CustomerInfo() As String
        Property AlternateName() As String
        Property ClientName() As String
#End Region

#Region " Events "

        Event UserValuesChanged(ByVal Sender As Object)

#End Region


    End Interface
End Namespace
