' Declares in code a DataSet that holds one table of rule rows. The dataset constructor adds that
' table. The table constructor declares all 27 columns by name and type. The row class exposes
' each column as a typed property that indexes the row by the same name. Rows are made through
' NewqryRulesAllRow, which works because the table's two overrides make NewRow produce the typed
' row class. AddqryRulesAllRow then attaches the row. Nothing here loads or computes data, so
' every value comes from whoever fills the rows.
Namespace Global.CYVETO.SQLAuditor.CodeSmith.ObjectModel

    ''' <summary>
    ''' The rule list as the program shows it: one row per enabled rule with its selection,
    ''' counters, status (ERuleStatus) and problem count. Built in memory by the rule collection.
    ''' </summary>
    Public Class qryRulesAll
        Inherits DataSet

        ''' <summary>
        ''' The table is the only one added, so it can be reached as Tables(0) or by its name
        ''' "qryRulesAll".
        ''' </summary>
        Public Sub New()
            Tables.Add(New qryRulesAllDataTable())
        End Sub

        Public Class qryRulesAllDataTable
            Inherits DataTable

            Public Sub New()
                ' The base constructor sets the table name that the dataset uses when the table is
                ' looked up by name.
                MyBase.New("qryRulesAll")
                ' These names are the keys that the row properties index by. A rename has to be
                ' made in both places, or the property throws ArgumentException at run time. No
                ' column sets a default or forbids nulls, so every field of a new row is DBNull
                ' until it is assigned.
                Columns.Add("IsEnabled", GetType(Boolean))
                Columns.Add("HasToBeProcessed", GetType(Boolean))
                Columns.Add("Title", GetType(String))
                Columns.Add("Description", GetType(String))
                Columns.Add("ReasonURL", GetType(String))
                Columns.Add("ScriptActionDescription", GetType(String))
                Columns.Add("CategoryName", GetType(String))
                Columns.Add("WizardDescription", GetType(String))
                Columns.Add("CurrentSelected", GetType(Boolean))
                ' SortOrder is a 16-bit column, so its property cannot carry values above 32767.
                Columns.Add("SortOrder", GetType(Short))
                ' RuleID is kept as text and RuleIntID as a number. Both are stored side by side,
                ' and neither is derived from the other here.
                Columns.Add("RuleID", GetType(String))
                Columns.Add("RuleIntID", GetType(Integer))
                ' The seven counters from ProcessedTimes to DontUnderstandTimes are plain
                ' integers. Nothing in this table keeps them consistent with ProcessPercent,
                ' ImplementPercent or IsProcessed, which are stored independently.
                Columns.Add("ProcessedTimes", GetType(Integer))
                Columns.Add("ImplementTimes", GetType(Integer))
                Columns.Add("AgreeTimes", GetType(Integer))
                Columns.Add("DisagreeTimes", GetType(Integer))
                Columns.Add("TooHardToImplementTimes", GetType(Integer))
                Columns.Add("IgnoreTimes", GetType(Integer))
                Columns.Add("DontUnderstandTimes", GetType(Integer))
                Columns.Add("RuleOptionString", GetType(String))
                Columns.Add("ProcessPercent", GetType(Double))
                Columns.Add("ImplementPercent", GetType(Double))
                Columns.Add("IsProcessed", GetType(Boolean))
                Columns.Add("Problems", GetType(Integer))
                ' Status holds a plain integer, so any enum value has to be converted to and from
                ' it by the code that uses the row.
                Columns.Add("Status", GetType(Integer))
                Columns.Add("ScriptLimitation", GetType(String))
                ' TimeTaken is text, so sorting on this column orders it as strings rather than by
                ' duration.
                Columns.Add("TimeTaken", GetType(String))
            End Sub

            Public Function NewqryRulesAllRow() As qryRulesAllRow
                ' The cast succeeds only because GetRowType and NewRowFromBuilder make NewRow
                ' build a qryRulesAllRow. The returned row is detached and has all fields DBNull
                ' until it is filled and passed to AddqryRulesAllRow.
                Return CType(NewRow(), qryRulesAllRow)
            End Function

            Public Sub AddqryRulesAllRow(ByVal row As qryRulesAllRow)
                ' DataRowCollection.Add throws ArgumentException for a row that already belongs to
                ' this or another table, so each new row can be added only once.
                Rows.Add(row)
            End Sub

            Protected Overrides Function GetRowType() As Type
                ' Tells the DataTable machinery which row class this table produces.
                Return GetType(qryRulesAllRow)
            End Function

            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                ' DataTable calls this whenever it creates a row. Returning the typed row here is
                ' what lets every row in Rows be cast to qryRulesAllRow.
                Return New qryRulesAllRow(builder)
            End Function
        End Class

        Public Class qryRulesAllRow
            Inherits DataRow

            ''' <summary>
            ''' This is Friend, so outside code gets rows only through the table's NewRow, which
            ''' supplies the builder that binds the row to these columns.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property IsEnabled() As Boolean
                Get
                    ' Casting DBNull to Boolean throws InvalidCastException, so this getter, like
                    ' every other getter for a value type, fails on a field that was never set.
                    Return CType(Me("IsEnabled"), Boolean)
                End Get
                Set(ByVal value As Boolean)
                    ' Setters write through the row indexer. On a row already in the table, each
                    ' assignment raises the column-changing events and moves an Unchanged row to
                    ' Modified.
                    Me("IsEnabled") = value
                End Set
            End Property

            Public Property HasToBeProcessed() As Boolean
                Get
                    Return CType(Me("HasToBeProcessed"), Boolean)
                End Get
                Set(ByVal value As Boolean)
                    Me("HasToBeProcessed") = value
                End Set
            End Property

            Public Property Title() As String
                Get
                    ' String getters also go through CType, so an unset field raises an exception
                    ' here instead of being read as an empty string.
                    Return CType(Me("Title"), String)
                End Get
                Set(ByVal value As String)
                    Me("Title") = value
                End Set
            End Property

            Public Property Description() As String
                Get
                    Return CType(Me("Description"), String)
                End Get
                Set(ByVal value As String)
                    Me("Description") = value
                End Set
            End Property

            Public Property ReasonURL() As String
                Get
                    Return CType(Me("ReasonURL"), String)
                End Get
                Set(ByVal value As String)
                    Me("ReasonURL") = value
                End Set
            End Property

            Public Property ScriptActionDescription() As String
                Get
                    Return CType(Me("ScriptActionDescription"), String)
                End Get
                Set(ByVal value As String)
                    Me("ScriptActionDescription") = value
                End Set
            End Property

            Public Property CategoryName() As String
                Get
                    Return CType(Me("CategoryName"), String)
                End Get
                Set(ByVal value As String)
                    Me("CategoryName") = value
                End Set
            End Property

            Public Property WizardDescription() As String
                Get
                    Return CType(Me("WizardDescription"), String)
                End Get
                Set(ByVal value As String)
                    Me("WizardDescription") = value
                End Set
            End Property

            Public Property CurrentSelected() As Boolean
                Get
                    Return CType(Me("CurrentSelected"), Boolean)
                End Get
                Set(ByVal value As Boolean)
                    Me("CurrentSelected") = value
                End Set
            End Property

            Public Property SortOrder() As Short
                Get
                    ' The column is typed Short, so the stored value is already Int16 and the cast
                    ' only unboxes it.
                    Return CType(Me("SortOrder"), Short)
                End Get
                Set(ByVal value As Short)
                    Me("SortOrder") = value
                End Set
            End Property

            Public Property RuleID() As String
                Get
                    Return CType(Me("RuleID"), String)
                End Get
                Set(ByVal value As String)
                    Me("RuleID") = value
                End Set
            End Property

            Public Property RuleIntID() As Integer
                Get
                    ' This returns the numeric identifier as stored. Nothing here ties it to the
                    ' text RuleID in the same row.
                    Return CType(Me("RuleIntID"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("RuleIntID") = value
                End Set
            End Property

            Public Property ProcessedTimes() As Integer
                Get
                    Return CType(Me("ProcessedTimes"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("ProcessedTimes") = value
                End Set
            End Property

            Public Property ImplementTimes() As Integer
                Get
                    Return CType(Me("ImplementTimes"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("ImplementTimes") = value
                End Set
            End Property

            Public Property AgreeTimes() As Integer
                Get
                    Return CType(Me("AgreeTimes"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("AgreeTimes") = value
                End Set
            End Property

            Public Property DisagreeTimes() As Integer
                Get
                    Return CType(Me("DisagreeTimes"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("DisagreeTimes") = value
                End Set
            End Property

            Public Property TooHardToImplementTimes() As Integer
                Get
                    Return CType(Me("TooHardToImplementTimes"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("TooHardToImplementTimes") = value
                End Set
            End Property

            Public Property IgnoreTimes() As Integer
                Get
                    Return CType(Me("IgnoreTimes"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("IgnoreTimes") = value
                End Set
            End Property

            Public Property DontUnderstandTimes() As Integer
                Get
                    Return CType(Me("DontUnderstandTimes"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("DontUnderstandTimes") = value
                End Set
            End Property

            Public Property RuleOptionString() As String
                Get
                    Return CType(Me("RuleOptionString"), String)
                End Get
                Set(ByVal value As String)
                    Me("RuleOptionString") = value
                End Set
            End Property

            Public Property ProcessPercent() As Double
                Get
                    ' No range check is made, so the value is whatever scale the writer stored.
                    Return CType(Me("ProcessPercent"), Double)
                End Get
                Set(ByVal value As Double)
                    Me("ProcessPercent") = value
                End Set
            End Property

            Public Property ImplementPercent() As Double
                Get
                    Return CType(Me("ImplementPercent"), Double)
                End Get
                Set(ByVal value As Double)
                    Me("ImplementPercent") = value
                End Set
            End Property

            Public Property IsProcessed() As Boolean
                Get
                    Return CType(Me("IsProcessed"), Boolean)
                End Get
                Set(ByVal value As Boolean)
                    Me("IsProcessed") = value
                End Set
            End Property

            Public Property Problems() As Integer
                Get
                    Return CType(Me("Problems"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("Problems") = value
                End Set
            End Property

            Public Property Status() As Integer
                Get
                    ' This returns the raw integer. Nothing here limits it to defined status
                    ' values.
                    Return CType(Me("Status"), Integer)
                End Get
                Set(ByVal value As Integer)
                    Me("Status") = value
                End Set
            End Property

            Public Property ScriptLimitation() As String
                Get
                    Return CType(Me("ScriptLimitation"), String)
                End Get
                Set(ByVal value As String)
                    Me("ScriptLimitation") = value
                End Set
            End Property

            Public Property TimeTaken() As String
                Get
                    ' The value comes back as the text that was stored, with no parsing into a
                    ' time span.
                    Return CType(Me("TimeTaken"), String)
                End Get
                Set(ByVal value As String)
                    Me("TimeTaken") = value
                End Set
            End Property
        End Class
    End Class

End Namespace
