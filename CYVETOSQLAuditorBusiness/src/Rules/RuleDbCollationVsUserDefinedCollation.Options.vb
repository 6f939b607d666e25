Namespace Rules

    Partial Public Class RuleDbCollationVsUserDefinedCollation

        ''' <summary>The options of this rule, as RuleOptionsManager names their keys.</summary>
        Public Enum EOptionField
            CheckColumnCollation
        End Enum

    End Class

End Namespace
