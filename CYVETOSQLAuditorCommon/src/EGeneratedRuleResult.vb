''' <summary>
''' Implicit values: SQL is 0, Wizard 1 and Information 2.
''' </summary>
Public Enum EGeneratedRuleResult
    SQL
    Wizard
    Information
End Enum
