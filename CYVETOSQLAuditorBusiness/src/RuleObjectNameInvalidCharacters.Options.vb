Partial Public Class RuleObjectNameInvalidCharacters

    ''' <summary>The options of this rule, as RuleOptionsManager names their keys.</summary>
    Public Enum EOptionField
        IsOnlyAphlanumericOnly
        InvalidCharacterString
        ObjectSelected
    End Enum

    ''' <summary>The kinds of object the rule checks, kept as one list in ObjectSelected.</summary>
    Public Enum EOptionField_ObjectSelected
        Table
        View
        Trigger
        StoreProcedure
        Column
    End Enum

    ''' <summary>The summary of a report row; {0} is the invalid characters found.</summary>
    Protected summaryFormat As String

    ''' <summary>The characters that object names should not hold, unless the options say otherwise.</summary>
    Public ReadOnly DefaultInvalidCharacters As String = " ~!@#$%^&*()+-=`{}|[]\:"";'<>?,./"

End Class
