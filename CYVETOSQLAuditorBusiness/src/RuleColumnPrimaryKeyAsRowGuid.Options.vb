Partial Public Class RuleColumnPrimaryKeyAsRowGuid

    ''' <summary>The options of this rule, as RuleOptionsManager names their keys.</summary>
    Public Enum EOptionField
        ShouldBeDataType
    End Enum

End Class
