Partial Public Class RuleCheckInvalidCharactersInData

    ''' <summary>The options of this rule, as RuleOptionsManager names their keys.</summary>
    Public Enum EOptionField
        InvalidCharacterString
        SpecialWords
        IsTreatAsFullWord
    End Enum

    ''' <summary>The stored forms of a tab, a line feed and a carriage return.</summary>
    Private Const Chr9 As String = "Chr(9)"
    Private Const Chr10 As String = "Chr(10)"
    Private Const Chr13 As String = "Chr(13)"

End Class
