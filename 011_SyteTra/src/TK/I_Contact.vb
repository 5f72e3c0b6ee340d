' Describes one campaign contact record and the actions on it: reschedule, process, reject and
' classify. Field values come through a default indexer keyed by field name, so contact("Name")
' returns that field as a string. The record is tied to three tables by primary-key values, which
' SetPKValues sets together with their key names.
Namespace TK
    Public Interface I_Contact

#Region " Properties "

        ReadOnly Property ContactId As String
        ReadOnly Property IsRecordRejectPossible() As Boolean
        ReadOnly Property IsRecordProcessedPossible() As Boolean
        ReadOnly Property IsRecordReschedulePossible() As Boolean
        ReadOnly Property IsUpdateCallCompStatsPossible() As Boolean

        ReadOnly Property ListName() As String
        Default Property ContactField(ByVal FieldName As String) As String


        Enum HandleTypes
            Internal
            ByTKServer
            PlanWhenNotRetrieved
        End Enum


        '###############################
        '   CCO_Tabels
        '###############################

        Sub RescheduleRecord(ByVal CallBack As I_CallBack)

        ''' <summary>
        ''' ProcessRecord and RejectRecord take no ID, unlike the I_CCO methods of the same purpose,
        ''' since they act on this contact.
        ''' </summary>
        Sub ProcessRecord()

        Sub RejectRecord()

        Sub Classify(ByVal Type As Integer)

        '###############################
        '   CCL_Tabel
        '###############################

        Property CCL_PK_Value() As String

        '###############################
        '   CCV
        '###############################

        Property CCV_PK_Value() As String

        '###############################
        '   CCOList
        '###############################

        Property CCO_PK_Value() As String
        Property Contact_Information() As String
        Property Contact_Information_IsChanged() As Boolean
        Property CallBackInformation() As I_CallBack
        Property Record_Status() As Integer
        Property Record_Type() As Integer
        Property Attempt() As Integer
        Property Agent_ID() As String
        Property Call_Time() As Integer
        Property CCORecord_HandleType() As HandleTypes

#End Region

#Region " Methods "

        ''' <summary>
        ''' Names and values come in pairs, one pair per table; only the values are also exposed as
        ''' properties.
        ''' </summary>
        Sub SetPKValues(ByVal CCL_PK_Name As String, ByVal CCL_PK_Value As String, ByVal CCV_PK_Name As String, ByVal CCV_PK_Value As String, ByVal CCO_PK_Name As String, ByVal CCO_PK_Value As String)

#End Region

    End Interface
End Namespace
