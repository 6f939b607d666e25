''' <summary>The options of one rule, kept by RuleOptionsManager under keys named after EnumRuleID.</summary>
Public Class RuleOptionBase
    Implements IRuleOption

    ''' <summary>
    ''' Every option class below inherits this, so each can be handled through IRuleOption; nothing
    ''' here sets it, so it holds ERuleID's zero value until the owner assigns it.
    ''' </summary>
    Public Property EnumRuleID() As ERuleID Implements IRuleOption.EnumRuleID

End Class

''' <summary>
''' As auto-properties, the Booleans in these classes start False and the Strings start Nothing
''' rather than an empty string, so code reading an unset option must allow for Nothing.
''' </summary>
Public Class RuleCheckInvalidCharactersInDataOption
    Inherits RuleOptionBase

    ''' <summary>
    ''' RuleCollectionTests shows a tab in this text stored in Configuration as the characters
    ''' Chr(9) and turned back into a tab when the options are loaded.
    ''' </summary>
    Public Property InvalidCharacterString() As String
    Public Property SpecialWords() As String
    Public Property IsTreatAsFullWord() As Boolean
End Class

Public Class RuleColumnConsistentPrimaryKeyOption
    Inherits RuleOptionBase

    Public Property OtherSuffix() As String
    Public Property IsTreatAsPrimaryKey() As Boolean
    Public Property IsDefaultSuffix() As Boolean
End Class

Public Class RulePrimaryKeyColumnsOption
    Inherits RuleOptionBase

    ''' <summary>
    ''' Int is the first member and so the zero value, which means a new RulePrimaryKeyColumnsOption
    ''' asks for Int until ShouldBeDataType is set.
    ''' </summary>
    Public Enum EPrimaryColumnDataType
        Int
        RowGUID
    End Enum

    Public Property ShouldBeDataType() As EPrimaryColumnDataType
End Class

Public Class RuleObjectInvalidCharactersOption
    Inherits RuleOptionBase

    Public Property IsGenerateScript() As Boolean
    Public Property IsOnlyAlphanumericValid() As Boolean
    Public Property IsTableSelected() As Boolean
    Public Property IsColumnSelected() As Boolean
    Public Property IsViewSelected() As Boolean
    Public Property IsTriggerSelected() As Boolean
    Public Property IsSPSelected() As Boolean
    Public Property InvalidCharacterString() As String
End Class

Public Class RuleDataTypeCheckOption
    Inherits RuleOptionBase

    Public Property FromDataType() As String
    Public Property ToDataType() As String
    Public Property FromDataType_DefaultValue() As String
    Public Property ToDataType_DefaultValue() As String
    Public Property EnabledRules() As Boolean
    Public Property IsEnglishCharacterSelected() As Boolean
    Public Property IsUnicodeCharacterSelected() As Boolean
    Public Property IsCustomizeCharacterSelected() As Boolean
    Public Property EnableToChangeBitToSmallint() As Boolean
    Public Property EnableToChangeSmallintToTinyint() As Boolean
    Public Property EnableToChangeIntToSmallint() As Boolean
    Public Property EnableToChangeBigintToInt() As Boolean
End Class

Public Class RuleDbCollationVsUserDefinedCollationOption
    Inherits RuleOptionBase

    Public Property CheckColumnCollation() As Boolean
    Public Property IsCheckAllDatabase() As Boolean
    Public Property UserDefinedCollation() As String
End Class

Public Class RuleObjectNameIsReservedWordOption
    Inherits RuleOptionBase

    Public Property ExcludedreservedWords() As String
    Public Property CheckFutureKeywords() As Boolean
End Class

Public Class RuleNamingConventionOption
    Inherits RuleOptionBase

    Public Property ColumnNameShouldNotSameWithTableName() As Boolean
    Public Property ShouldHaveSameColumnNameInConstraint() As Boolean
    Public Property ShouldCheckTableNameSingularOrPlural() As Boolean
    Public Property ShouldCheckTableNameSingular() As Boolean
End Class
