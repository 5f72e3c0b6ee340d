' Declares a rule set that turns an object into a string, with rules chosen by call direction or
' disabled.
Namespace TK


    Public Interface IFormattingRule

        Enum FormattingRuleType
            [Disabled]
            InboundCall
            OutboundCall
        End Enum

        Function ApplyRules(ByVal obj As Object, ByVal ruleType As FormattingRuleType, ByVal replaceInputProperty As String) As String

    End Interface

End Namespace
