Namespace TK
    Public Interface I_CallBack

#Region " Properties "
        Enum Call_Back_Options
            NotSet
            IsSet
            Deleted
        End Enum
        ''' <summary>
        ''' Values are explicit and not contiguous. A CType from any other Integer still succeeds
        ''' but gives an unnamed value.
        ''' </summary>
        Enum Call_Results
            Unknown = 28 '= Do not Call 
            Answer = 33
            Busy = 06
            NoAnswer = 07
            OK = 00 '= Customer Information Changed. A wrong value for this. If Call Information = Unknown then set to 0. I change that value also.
            Rejected = -1
        End Enum
        ''' <summary>
        ''' NoCall has no explicit value, so it is 0. The others are set explicitly, so declaration
        ''' order is not numeric order.
        ''' </summary>
        Enum CallBackTypes
            NoCall
            Updated = 10
            General = 2 'These campains are general to the campaign e.g. announcement or notification
            PersonalCallBack = 5
            CampaignCallBack = 6
            PersonalRescheduled = 4
            CampaignRescheduled = 3
        End Enum
        Property OriginalPhoneNumber() As String
        Property CallBackOption() As Call_Back_Options
        Property CallBackDate() As Date
        Property CallBackType() As CallBackTypes
        Property CallBackAgentID() As String
        Property CallBackPhoneNumber() As String
        ''' <summary>
        ''' Read-only, so only the implementation decides when the callback number counts as
        ''' changed.
        ''' </summary>
        ReadOnly Property CallBackPhoneNumberChanged() As Boolean
        Property FromTime() As Date 'Both set and Get are Possible from TK.
        Property TillTime() As Date 'Both set and Get are Possible from TK.
        Property Call_Result() As Call_Results
        Property PhoneNumberUnknown() As Boolean

#End Region

    End Interface
End Namespace
