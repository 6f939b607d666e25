Partial Public Class RuleColumnConsistentPrimaryKey

    ''' <summary>The options of this rule, as RuleOptionsManager names their keys.</summary>
    Public Enum EOptionField
        OtherSuffix
        IsTreatAsPrimaryKey
        IsDefaultSuffix
    End Enum

    ''' <summary>The suffix that makes a table's key column name: [TableName] + "ID".</summary>
    Private Const _defaultVale_primaryKeySuffix As String = "ID"

End Class
