''' <summary>
''' Implementers must supply both Get and Set, since the property is not ReadOnly.
''' </summary>
Public Interface IRuleOption
    Property EnumRuleID() As ERuleID
End Interface
