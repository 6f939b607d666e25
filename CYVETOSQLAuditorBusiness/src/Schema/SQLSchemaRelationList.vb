Option Compare Text

Imports System.Data.OleDb
Imports System.Text

Namespace Schema

    ''' <summary>
    ''' Read-only collection of foreign-key relations from the schema store, selected by relation
    ''' type and optionally narrowed to one table and column. LoadSchema fills its list, and every
    ''' indexer, Count and GetEnumerator pass through CheckSchemaLoaded before they touch that list.
    ''' </summary>
    Public Class SQLSchemaRelationList
        Inherits SQLSchemaObjectBase
        Implements Collections.IEnumerable

        '//
        '// Constants
        '//
        Public Const RELATION_COLUMNS_SQL_REFERENCING As String = "SELECT * FROM [qrySchemaRelationColumnListReferencing] WHERE [RelationName] = '{0}'"
        Public Const RELATION_COLUMNS_SQL_REFERENCED As String = "SELECT * FROM [qrySchemaRelationColumnListReferenced] WHERE [RelationName] = '{0}'"

        '//
        '// Data Members
        '//
        Protected mrelationType As SQLSchemaRelationType
        ''' <summary>
        ''' Holds SQLSchemaRelation objects in the order the store returns them; LoadSchema clears
        ''' it before refilling, so a reload never duplicates entries.
        ''' </summary>
        Protected maylRelation As New ArrayList
        ''' <summary>
        ''' These filters are read only when LoadSchema runs with ParentRelations or ChildRelations;
        ''' with AllRelations they have no effect.
        ''' </summary>
        Protected mstrTableName As String
        Protected mstrColumnName As String

        '//
        '// Constructors
        '//
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, ByVal prelationType As SQLSchemaRelationType)
            ConstructorInternal(pstrSchemaSourceConnectionString, prelationType)
        End Sub
        ''' <summary>
        ''' The table-scoped overloads store their filters first and then share ConstructorInternal;
        ''' no constructor reads the store.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, ByVal prelationType As SQLSchemaRelationType, ByVal pstrTableName As String)
            mstrTableName = pstrTableName
            ConstructorInternal(pstrSchemaSourceConnectionString, prelationType)
        End Sub
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, ByVal prelationType As SQLSchemaRelationType, ByVal pstrTableName As String, ByVal pstrColumnName As String)
            mstrTableName = pstrTableName
            mstrColumnName = pstrColumnName
            ConstructorInternal(pstrSchemaSourceConnectionString, prelationType)
        End Sub
        Protected Sub ConstructorInternal(ByVal pstrSchemaSourceConnectionString As String, ByVal prelationType As SQLSchemaRelationType)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mrelationType = prelationType
        End Sub

        '//
        '// Properties
        '//
        Default Public ReadOnly Property Item(ByVal pstrRelationName As String) As SQLSchemaRelation
            Get
                ' Linear search that returns the first relation whose name matches. Under Option
                ' Compare Text the match ignores case, so "FK_Order" finds "fk_order". No match
                ' gives Nothing rather than an error.
                CheckSchemaLoaded()
                For Each childRelation As SQLSchemaRelation In maylRelation
                    If childRelation.Name = pstrRelationName Then
                        Return childRelation
                    End If
                Next
                Return Nothing
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As SQLSchemaRelation
            Get
                CheckSchemaLoaded()
                ' An index outside 0 to Count-1 makes the ArrayList throw
                ' ArgumentOutOfRangeException.
                Return CType(maylRelation(index), SQLSchemaRelation)
            End Get
        End Property
        Public Property TableName() As String
            Get
                Return mstrTableName
            End Get
            Set(ByVal Value As String)
                ' Changing a filter after a load does not change the held relations until
                ' LoadSchema runs again.
                mstrTableName = Value
            End Set
        End Property
        Public Property ColumnName() As String
            Get
                Return mstrColumnName
            End Get
            Set(ByVal Value As String)
                mstrColumnName = Value
            End Set
        End Property
        Public ReadOnly Property Count() As Integer
            Get
                CheckSchemaLoaded()
                Return maylRelation.Count
            End Get
        End Property

        '//
        '// Methods
        '//
        Protected Overrides Function LoadSchema() As Boolean

            '//
            '// Get the recordset of relation data
            '//
            Dim drData As OleDbDataReader
            Dim strSQL As New StringBuilder(50)
            maylRelation.Clear()
            ' The relation type picks the filter. Parent relations are rows whose referenced table
            ' is this table, so they are keys in other tables that point here. Child relations are
            ' rows whose own object is this table.
            Select Case mrelationType
                Case SQLSchemaRelationType.AllRelations
                    strSQL.Append("SELECT * FROM [qrySchemaRelationList] ")

                Case SQLSchemaRelationType.ParentRelations
                    ' Doubling single quotes keeps the name inside the literal, so O'Neil becomes
                    ' 'O''Neil'.
                    strSQL.Append("SELECT * FROM [schemaKeys] WHERE [ReferencedTableName]='" & Replace(mstrTableName, "'", "''") & "' ")
                    ' An empty column name, or Nothing, which VB treats as equal to String.Empty,
                    ' leaves the query filtered by table only.
                    If mstrColumnName = String.Empty Then
                    Else
                        strSQL.Append("AND [ReferencedColumn] = '" & Replace(mstrColumnName, "'", "''") & "' ")
                    End If

                Case SQLSchemaRelationType.ChildRelations
                    strSQL.Append("SELECT * FROM [schemaKeys] WHERE [ObjectName]='" & Replace(mstrTableName, "'", "''") & "' ")
                    If mstrColumnName = String.Empty Then
                    Else
                        strSQL.Append("AND [KeyColumn] = '" & Replace(mstrColumnName, "'", "''") & "' ")
                    End If
            End Select
            drData = GetSchemaDataReader(strSQL.ToString)

            '//
            '// Loop through the datareader creating schema objects
            '//
            Dim relation As SQLSchemaRelation
            Try
            While drData.Read
                ' Each relation gets its own pair of column queries built from the constants, so
                ' it can read its column lists from the store later without this reader.
                relation = New SQLSchemaRelation(mstrSchemaSourceConnectionString, String.Format(RELATION_COLUMNS_SQL_REFERENCING, Replace(Convert.ToString(drData("Name")), "'", "''")), String.Format(RELATION_COLUMNS_SQL_REFERENCED, Replace(Convert.ToString(drData("Name")), "'", "''")))
                ' Convert.ToBoolean and Convert.ToInt32 throw InvalidCastException on a DBNull
                ' field, while Convert.ToString turns DBNull into an empty string.
                relation.IsChecked = Convert.ToBoolean(drData("Checked"))
                relation.IsClustered = Convert.ToBoolean(drData("Clustered"))
                relation.IsExcludedFromReplication = Convert.ToBoolean(drData("ExcludeReplication"))
                relation.FillFactor = Convert.ToInt32(drData("FillFactor"))
                relation.ID = Convert.ToInt32(drData("ID"))
                relation.Name = Convert.ToString(drData("Name"))
                relation.TableName = Convert.ToString(drData("ObjectName"))
                relation.TableOwner = Convert.ToString(drData("ObjectOwner"))
                relation.ReferencedKeyName = Convert.ToString(drData("ReferencedKey"))
                relation.ReferencedTableName = Convert.ToString(drData("ReferencedTableName"))
                relation.ReferencedTableOwner = Convert.ToString(drData("ReferencedTableOwner"))
                relation.IsUpdateCascade = Convert.ToBoolean(drData("IsUpdateCascade"))
                relation.IsDeleteCascade = Convert.ToBoolean(drData("IsDeleteCascade"))
                maylRelation.Add(relation)
            End While
            Finally
            drData.Close()
            End Try

            ' The flags are set only after the reader closes, so an exception while reading skips
            ' them.
            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True
        End Function

        ''' <summary>
        ''' Returns an enumerator over the live list; a reload that clears the list during
        ''' enumeration makes the enumerator throw InvalidOperationException.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            CheckSchemaLoaded()
            Return maylRelation.GetEnumerator
        End Function

    End Class

End Namespace
