Namespace Rules

    Partial Public Class RuleObjectNameIsReservedWord

        ''' <summary>The options of this rule, as RuleOptionsManager names their keys.</summary>
        Public Enum EOptionField
            ExcludedreservedWords
            CheckFutureKeywords
        End Enum

    End Class

End Namespace
