Option Compare Text

Imports System.Data.OleDb

Namespace Schema

    ''' <summary>
    ''' Collection of every rule in the schema store, ordered by name and filled on first use
    ''' through CheckSchemaLoaded.
    ''' </summary>
    Public Class SQLSchemaRuleList
        Inherits SQLSchemaObjectBase
        Implements Collections.IEnumerable

        '//
        '// Data Members
        '//
        Protected maylRule As New ArrayList

        '//
        '// Constructors
        '//
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaRules"
        End Sub

        '//
        '// Properties
        '//
        Default Public ReadOnly Property Item(ByVal pstrRuleName As String) As SQLSchemaRule
            Get
                CheckSchemaLoaded()
                ' The first rule whose name matches is returned. Option Compare Text makes the
                ' comparison ignore case, and no match returns Nothing.
                For Each childRule As SQLSchemaRule In maylRule
                    If childRule.Name = pstrRuleName Then
                        Return childRule
                    End If
                Next
                Return Nothing
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As SQLSchemaRule
            Get
                CheckSchemaLoaded()
                ' An index outside 0 to Count-1 makes the ArrayList throw
                ' ArgumentOutOfRangeException.
                Return CType(maylRule(index), SQLSchemaRule)
            End Get
        End Property
        Public ReadOnly Property Count() As Integer
            Get
                CheckSchemaLoaded()
                Return maylRule.Count
            End Get
        End Property

        '//
        '// Methods
        '//
        Protected Overrides Function LoadSchema() As Boolean

            '//
            '// Get the recordset of rules
            '//
            Dim drData As OleDbDataReader = GetSchemaDataReader("SELECT * FROM [schemaRules] ORDER BY [Name]")
            ' The list is cleared only after the reader is obtained, so a failing query leaves the
            ' previous rules in place, and a reload replaces the list instead of appending to it.
            maylRule.Clear()

            '//
            '// Loop through the datareader creating schema objects
            '//
            Dim rule As SQLSchemaRule
            Try
            While drData.Read
                rule = New SQLSchemaRule(mstrSchemaSourceConnectionString)
                ' A DBNull CreateDate makes Convert.ToDateTime throw, which ends the load before
                ' the flags are set; DBNull text columns become empty strings.
                rule.CreateDate = Convert.ToDateTime(drData("CreateDate"))
                rule.Name = Convert.ToString(drData("Name"))
                rule.Owner = Convert.ToString(drData("Owner"))
                ' The setter trims the script and appends one newline, so SQLSchemaRule.Script
                ' receives text that ends in a line break.
                rule.SQLScript = Convert.ToString(drData("SQLScript"))
                rule.Text = Convert.ToString(drData("Text"))
                maylRule.Add(rule)
            End While
            Finally
                drData.Close()
            End Try

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Enumerates the live list; clearing it by a reload during enumeration makes the
            ' enumerator throw InvalidOperationException.
            CheckSchemaLoaded()
            Return maylRule.GetEnumerator
        End Function

    End Class

End Namespace
