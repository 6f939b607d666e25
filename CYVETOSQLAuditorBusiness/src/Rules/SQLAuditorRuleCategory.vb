Option Compare Text

Namespace Rules
    ''' <summary>
    ''' SQLAuditor Rule Category
    ''' </summary>
    Module SQLAuditorRuleCategory
        ''' <summary>
        ''' Indexed by the ID enum, so the order must match: Desc(ID.Views) is Desc(4), 'Views', and
        ''' ID.StoredProcedures (5) maps to 'StoredProcedures and Views'.
        ''' </summary>
        Friend Desc() As String = {"General", "Data Structure", "Relationships", "Data", "Views", _
                                   "StoredProcedures and Views", "Functions", "Collation"}

        ''' <summary>
        ''' SQLAuditor Rule Category Enumeration
        ''' </summary>
        ''' <remarks>
        ''' If any change made in the description of the rule category in cyvetoSQLAuditorsweRulesStructure.xml file,
        ''' it only required to change the Description accordingly in the enumid
        ''' </remarks>
        Friend Enum ID As Integer
            ''' <summary>
            ''' Values run 0 to 7 with no gaps so each is a valid index into Desc; a new category
            ''' needs its text added at the same position.
            ''' </summary>
            General = 0
            DataStructure = 1
            Relationships = 2
            Data = 3
            Views = 4
            StoredProcedures = 5
            Functions = 6
            Collation = 7
        End Enum
    End Module

End Namespace
