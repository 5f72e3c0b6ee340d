' Holds the dialing settings for a line: prefixes, country, area and location codes, project-code
' layout and a display text for each call state. The default read-only indexer maps an
' I_CTI.CallStates value to text, so settings(state) gives that state's label.
Namespace TK
    Public Interface I_TKSetting

#Region " Properties "

        ''' <summary>
        ''' ProjectCodeTypes has one member, which is 0 and so also the default of ProjectCodeType.
        ''' </summary>
        Enum ProjectCodeTypes
            PREFIX_CODE_EXTPEFIX_NUMBER
        End Enum
        '   F_PFX_1+ F_CODE (default = 0) + F_EXT_PFX_1 (default = "") + a number (no of digits in the code)

        Property ProjectCodePrefix() As String
        Property ProjectCodeLength() As Integer
        Property ProjectCodeType() As ProjectCodeTypes
        Property ExternalPrefix() As String
        Property RemoveExternalPrefix() As String
        Property CountryCode() As String
        Property AreaCode() As String
        Property LocationCode() As String
        Property LinePrefix() As String
        Property NationalPrefix() As String
        Property InternationalPrefix() As String
        Property CCDPrefix() As String ' If Dial on off hold then set this prefix 
        Property MaxLengthOfInternalNumbers() As String
        Property DefaultDDITag() As String
        Property TEST_NumberForExternal() As String

        ReadOnly Property CountryInfo() As CountryInfo
        ReadOnly Property CityInfo() As CityInfo
        ReadOnly Property AreaCodeSupported() As Boolean

        Property RemoveAreaCode() As Boolean
        Property RemoveLocationCode() As Boolean
        ''' <summary>
        ''' FormattingRules holds an IFormattingRule, whose ApplyRules picks its rules by call
        ''' direction.
        ''' </summary>
        Property FormattingRules() As IFormattingRule
        Default ReadOnly Property TextOfCallState(ByVal CallState As I_CTI.CallStates) As String

#End Region

#Region " Methods "

#End Region

    End Interface
End Namespace
