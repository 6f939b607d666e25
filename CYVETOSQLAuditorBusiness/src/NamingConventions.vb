''' <summary>
''' The prefixes that object names should start with, one row per kind of object, kept in the
''' table tblNamingConvention of the local data store (read once per process).
''' </summary>
Public NotInheritable Class NamingConventions

    ''' <summary>One kind of object: its prefixes and excluded prefixes (comma lists) and the default prefix.</summary>
    Public Class NamingConventionRow

        ''' <summary>
        ''' This may wrap Nothing when Row finds no match for the object type. In that case every
        ''' member of the wrapper throws NullReferenceException.
        ''' </summary>
        Private ReadOnly m_row As DataRow

        Friend Sub New(ByVal row As DataRow)
            m_row = row
        End Sub

        Public ReadOnly Property PrefixValue() As String
            Get
                ' CStr throws on a DBNull field, so callers test IsPrefixValueNull before reading
                ' this.
                Return CStr(m_row("PrefixValue"))
            End Get
        End Property

        Public ReadOnly Property ExcludedPrefixValue() As String
            Get
                Return CStr(m_row("ExcludedPrefixValue"))
            End Get
        End Property

        Public ReadOnly Property PrefixDefaultValue() As String
            Get
                ' This column has no null test, so a null default prefix reaches callers as an
                ' exception.
                Return CStr(m_row("PrefixDefaultValue"))
            End Get
        End Property

        Public Function IsPrefixValueNull() As Boolean
            Return m_row.IsNull("PrefixValue")
        End Function

        Public Function IsExcludedPrefixValueNull() As Boolean
            Return m_row.IsNull("ExcludedPrefixValue")
        End Function

    End Class

    ''' <summary>
    ''' The table is filled on first use and kept for the life of the process, so later edits to
    ''' tblNamingConvention are not seen.
    ''' </summary>
    Private Shared m_table As DataTable

    Private Shared Function Row(ByVal objectType As String) As NamingConventionRow
        ' The table is built in a local and assigned to m_table last. A failed load or key
        ' assignment therefore leaves the cache empty, and the next call tries again.
        If m_table Is Nothing Then
            Dim table As New DataTable("tblNamingConvention")
            clsLocalDataHandling.GetTableFromAccessDB(table, "SELECT * FROM tblNamingConvention", CommandType.Text)
            ' Keying on ObjectType lets Rows.Find look a row up by name. Duplicate ObjectType
            ' values make this assignment throw.
            table.PrimaryKey = New DataColumn() {table.Columns("ObjectType")}
            m_table = table
        End If
        ' When the object type has no row, Find returns Nothing and the wrapper is created anyway,
        ' so the failure appears only when a property is read.
        Return New NamingConventionRow(m_table.Rows.Find(objectType))
    End Function

    Private Shared Function IsEmptyPrefix(ByVal objectType As String) As Boolean
        Dim convention As NamingConventionRow = Row(objectType)
        ' A list made only of spaces and commas counts as empty. For example, " , ," trims to the
        ' empty string and returns True.
        Return convention.IsPrefixValueNull() OrElse convention.PrefixValue.Trim(" "c, ","c) = String.Empty
    End Function

    Public Shared ReadOnly Property TableRow() As NamingConventionRow
        Get
            ' Each call does a fresh Find on the cached table and returns a new wrapper.
            Return Row("Table")
        End Get
    End Property

    Public Shared ReadOnly Property TriggerRow() As NamingConventionRow
        Get
            Return Row("Trigger")
        End Get
    End Property

    Public Shared ReadOnly Property ViewRow() As NamingConventionRow
        Get
            Return Row("View")
        End Get
    End Property

    Public Shared ReadOnly Property StoredProcedureRow() As NamingConventionRow
        Get
            Return Row("StoredProcedure")
        End Get
    End Property

    Public Shared ReadOnly Property ClusteredPrimaryKeyRow() As NamingConventionRow
        Get
            Return Row("ClusteredPrimaryKey")
        End Get
    End Property

    Public Shared ReadOnly Property NonClusteredPrimaryKeyRow() As NamingConventionRow
        Get
            Return Row("NonClusteredPrimaryKey")
        End Get
    End Property

    Public Shared ReadOnly Property ClusteredUniqueIndexRow() As NamingConventionRow
        Get
            Return Row("ClusteredUniqueIndex")
        End Get
    End Property

    Public Shared ReadOnly Property ClusteredNonUniqueIndexRow() As NamingConventionRow
        Get
            Return Row("ClusteredNonUniqueIndex")
        End Get
    End Property

    Public Shared ReadOnly Property NonClusteredUniqueIndexRow() As NamingConventionRow
        Get
            Return Row("NonClusteredUniqueIndex")
        End Get
    End Property

    Public Shared ReadOnly Property NonClusteredIndexRow() As NamingConventionRow
        Get
            Return Row("NonClusteredIndex")
        End Get
    End Property

    Public Shared ReadOnly Property IsEmptyPrefixTable() As Boolean
        Get
            ' Empty-prefix tests exist only for tables, triggers, views and stored procedures, not
            ' for the index rows.
            Return IsEmptyPrefix("Table")
        End Get
    End Property

    Public Shared ReadOnly Property IsEmptyPrefixTrigger() As Boolean
        Get
            Return IsEmptyPrefix("Trigger")
        End Get
    End Property

    Public Shared ReadOnly Property IsEmptyPrefixView() As Boolean
        Get
            Return IsEmptyPrefix("View")
        End Get
    End Property

    Public Shared ReadOnly Property IsEmptyPrefixStoredProcedure() As Boolean
        Get
            Return IsEmptyPrefix("StoredProcedure")
        End Get
    End Property

End Class
