' Declares the campaign controller for outbound contacts: it starts and stops a campaign, hands
' out contacts through the NewContact events and acts on contact records. Each action has a
' matching Is...Possible property, such as IsCampaignStartPossible for StartCampaign or
' IsRecordReschedulePossible for RescheduleRecord. Record actions name a contact by an Integer
' ContactID, while the Contacts lookup takes the ID as a String.
Namespace TK
    Public Interface I_CCO

#Region " Properties "
        ''' <summary>
        ''' The values are not sequential: Preview is 1, Progressive 3 and
        ''' PreviewWithManualSelection 9, so store and compare them by value, not by position.
        ''' </summary>
        Enum CampaignModes
            Preview = 1
            PreviewWithManualSelection = 9
            Progressive = 3
        End Enum

        ReadOnly Property ActiveContact() As I_Contact
        ReadOnly Property Contacts(ByVal ContactID As String) As I_Contact
        ReadOnly Property Contacts() As List(Of I_Contact)
        ReadOnly Property IsPreviewRecordPossible() As Boolean
        ReadOnly Property IsRecordRejectPossible(ByVal ContactID As Integer) As Boolean
        ReadOnly Property IsRecordProcessedPossible(ByVal ContactID As Integer) As Boolean
        ReadOnly Property IsRecordReschedulePossible(ByVal ContactID As Integer) As Boolean
        ReadOnly Property IsUpdateCallCompStatsPossible(ByVal ContactID As Integer) As Boolean
        ReadOnly Property IsCampaignStartPossible() As Boolean
        ReadOnly Property IsCampaignStopPossible() As Boolean
        ReadOnly Property CampaignMode() As CampaignModes
#End Region

#Region " Events "
        Event NewContact(ByVal CCO As I_CCO, ByVal CC_CAll As Object, ByVal newContact As I_Contact)
        Event NewContactFromName(ByVal CCO As I_CCO, ByVal newContact As I_Contact, ByVal CallingListName As String, ByVal CampaignName As String)
        Event ContactStateChanged(ByVal Sender As Object)
#End Region

#Region " Methods "
        Sub StartCampaign(ByVal CampaignID As String)
        Sub StopCampaign()
        Sub PreviewRecord()
        Sub RescheduleRecord(ByVal ContactID As Integer, ByVal CallBack As I_CallBack)
        Sub ProcessRecord(ByVal ContactID As Integer)
        Sub RejecRecord(ByVal ContactID As Integer)

#End Region
    End Interface
End Namespace
