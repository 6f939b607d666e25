Namespace Rules

    Partial Public Class RuleDatatypeCheck

        ''' <summary>The options of these rules, as RuleOptionsManager names their keys.</summary>
        Public Enum ERuleOptionField
            EnableRules
            CharacterType
            EnableToChangeSmallintToTinyint
            EnableToChangeIntToSmallint
            EnableToChangeBigintToInt
        End Enum

        ''' <summary>The data type a rule finds and the one it suggests, "from,to".</summary>
        Private Const RuleDataTypeCheck_NCharToChar As String = "nchar,char"
        Private Const RuleDataTypeCheck_NVarcharToVarchar As String = "nvarchar,varchar"
        Private Const RuleDataTypeCheck_NTextToText As String = "ntext,text"
        Private Const RuleDataTypeCheck_DatetimeToSmalldatetime As String = "datetime,smalldatetime"

    End Class

End Namespace
