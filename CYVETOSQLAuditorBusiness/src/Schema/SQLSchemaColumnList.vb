Option Compare Text
Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.Framework.Data

Namespace Schema

    ''' <summary>
    ''' Holds the columns of one table read from the schema snapshot and exposes them as a
    ''' non-generic IList. LoadSchema runs the query given to the constructor, builds one
    ''' SQLSchemaColumn per row and copies ParentTable into each, so ParentTable should be set
    ''' before loading for column scripts that need the database collation. Columns can then be
    ''' found by position or, ignoring case, by name. TableNameOwner is independent of the loaded
    ''' rows and only filters the candidate-column queries.
    ''' </summary>
    Public Class SQLSchemaColumnList
        Inherits SQLSchemaObjectBase
        Implements IList

#Region " Class Member Declarations "
        Protected mParentTable As SQLSchemaTable
        ''' <summary>
        ''' Backing store for every member; LoadSchema clears and refills it, and the IList members
        ''' forward to it.
        ''' </summary>
        Protected maylColumn As New ArrayList
        ''' <summary>
        ''' Value placed in the WHERE clause of the candidate-column queries, so it must be set
        ''' before calling them.
        ''' </summary>
        Protected mstrTableNameOwner As String
#End Region ' Class Member Declarations

#Region " Constructors "
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, ByVal pstrSchemaSourceSQL As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = pstrSchemaSourceSQL
        End Sub
#End Region ' Constructors

#Region " Class Property Declarations "

        Public Property ParentTable() As SQLSchemaTable
            Get
                Return mParentTable
            End Get
            Set(ByVal Value As SQLSchemaTable)
                mParentTable = Value
            End Set
        End Property

        ''' <summary>
        ''' Linear scan that returns the first column whose Name matches; Option Compare Text makes
        ''' the match ignore case, so Qty finds QTY. Returns Nothing when no column matches or the
        ''' list is empty. Every stored element is cast to SQLSchemaColumn here, so only columns
        ''' should be put in the list.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal pstrColumnName As String) As SQLSchemaColumn
            Get
                CheckSchemaLoaded()

                For Each sqlColumn As SQLSchemaColumn In maylColumn
                    If sqlColumn.Name = pstrColumnName Then
                        Return sqlColumn
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public Property TableNameOwner() As String
            Get
                Return mstrTableNameOwner
            End Get
            Set(ByVal Value As String)
                mstrTableNameOwner = Value
            End Set
        End Property

#Region " ICollection Interface "
        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                CheckSchemaLoaded()
                Return maylColumn.Count
            End Get
        End Property
#End Region

#End Region ' Class Property Declarations

#Region " Public Methods "

        ''' <summary>
        ''' Reads every row from the source named in the constructor and turns each into a column
        ''' object; clearing first means a repeated load replaces the columns rather than appending
        ''' to them.
        ''' </summary>
        Protected Overrides Function LoadSchema() As Boolean
            Dim schemaColumn As SQLSchemaColumn
            Dim sdrSchema As OleDbDataReader
            sdrSchema = GetSchemaDataReader(mstrSchemaSourceSQL)

            maylColumn.Clear()
            Try
            Do While sdrSchema.Read()
                schemaColumn = New SQLSchemaColumn(mstrSchemaSourceConnectionString)

                ' Copied into each column so it can reach its table's database collation when
                ' scripted.
                schemaColumn.ParentTable = mParentTable
                schemaColumn.IsAllow_Nulls = Convert.ToBoolean(sdrSchema("Allow_Nulls"))
                schemaColumn.Collation = Convert.ToString(sdrSchema("Collation"))
                schemaColumn.Datatype = Convert.ToString(sdrSchema("Datatype"))
                ' When Default_Object is true, Default_Value is kept as the default's name and
                ' DefaultValue stays unset, so the column's Create script writes no DEFAULT
                ' clause; otherwise Default_Owner supplies DefaultName, which Script uses as the
                ' CONSTRAINT name, and Default_Value supplies the expression.
                If Convert.ToBoolean(sdrSchema("Default_Object")) Then
                    schemaColumn.DefaultName = Convert.ToString(sdrSchema("Default_Value"))
                    schemaColumn.DefaultOwner = Convert.ToString(sdrSchema("Default_Owner"))
                Else
                    schemaColumn.DefaultName = Convert.ToString(sdrSchema("Default_Owner"))
                    schemaColumn.DefaultValue = Convert.ToString(sdrSchema("Default_Value"))
                End If
                schemaColumn.Description = Convert.ToString(sdrSchema("Description"))
                schemaColumn.Formula = Convert.ToString(sdrSchema("Formula"))
                schemaColumn.IsIdentity = Convert.ToBoolean(sdrSchema("Identity"))
                schemaColumn.Identity_Increment = Convert.ToInt32(sdrSchema("Identity_Increment"))
                schemaColumn.Identity_Seed = Convert.ToInt32(sdrSchema("Identity_Seed"))
                schemaColumn.Is_RowGUID = Convert.ToBoolean(sdrSchema("Is_RowGUID"))
                schemaColumn.IsKey = Convert.ToBoolean(sdrSchema("Key"))
                schemaColumn.Length = Convert.ToInt32(sdrSchema("Length"))
                ' Name and ObjectName set here are what the column's own LoadSchema later reads to
                ' build its child lists.
                schemaColumn.Name = Convert.ToString(sdrSchema("Name"))
                schemaColumn.ObjectName = Convert.ToString(sdrSchema("ObjectName"))
                schemaColumn.ObjectOwner = Convert.ToString(sdrSchema("ObjectOwner"))
                schemaColumn.ObjectType = Convert.ToString(sdrSchema("ObjectType"))
                schemaColumn.Precision = Convert.ToInt32(sdrSchema("Precision"))
                schemaColumn.Rule = Convert.ToString(sdrSchema("Rule"))
                schemaColumn.Rule_Owner = Convert.ToString(sdrSchema("Rule_Owner"))
                schemaColumn.Scale = Convert.ToInt32(sdrSchema("Scale"))
                ' A null Order falls back to 1, so several columns can end up sharing order 1.
                If sdrSchema("Order") Is DBNull.Value Then
                    schemaColumn.ColumnOrder = 1
                Else
                    schemaColumn.ColumnOrder = Convert.ToInt32(sdrSchema("Order"))
                End If

                maylColumn.Add(schemaColumn)
            Loop

            Finally
            sdrSchema.Close()
            End Try

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

            Return Nothing
        End Function

#Region " IEnumerable Interface "
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            CheckSchemaLoaded()
            Return maylColumn.GetEnumerator
        End Function
#End Region

        Public Function GetClusteredIndexCandidateColumns() As DataTable
            ' Single quotes in the owner-qualified name are doubled to keep it inside the SQL
            ' literal: O'Brien.Sales becomes 'O''Brien.Sales'. The returned table is named
            ' schemaColumns.
            Return GetSchemaDataTable("SELECT * FROM [qrySchemaColumnsClusteredIndexCandidatesStats] WHERE [ObjectName]='" & Replace(mstrTableNameOwner, "'", "''") & "'", "schemaColumns")
        End Function

        Public Function GetPrimaryKeyCandidateColumns() As DataTable
            Return GetSchemaDataTable("SELECT * FROM [qrySchemaColumnsClusteredIndexCandidatesStats] WHERE [ObjectName]='" & Replace(mstrTableNameOwner, "'", "''") & "'", "schemaColumns")
        End Function

#Region " ICollection Interface "
        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            ' Always throws, so the columns cannot be copied out through ICollection.
            Throw New NotSupportedException("CopyTo is not supported")
        End Sub

        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                CheckSchemaLoaded()
                Return maylColumn.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                CheckSchemaLoaded()
                Return maylColumn.SyncRoot
            End Get
        End Property
#End Region

#Region " IList Interface "
        ''' <summary>
        ''' Appends without checking for duplicates; if two entries share a name, the name indexer
        ''' returns the earlier one.
        ''' </summary>
        Public Function Add(ByVal column As SQLSchemaColumn) As Integer
            CheckSchemaLoaded()
            Return maylColumn.Add(column)
        End Function

        ''' <summary>
        ''' Accepts any object and appends it unchecked.
        ''' </summary>
        Private Function System_Collections_IList_Add(ByVal value As Object) As Integer Implements IList.Add
            CheckSchemaLoaded()
            Return maylColumn.Add(value)
        End Function

        Public Sub Clear() Implements IList.Clear
            CheckSchemaLoaded()
            maylColumn.Clear()
        End Sub

        Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
            CheckSchemaLoaded()
            Return maylColumn.Contains(value)
        End Function

        Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            CheckSchemaLoaded()
            Return maylColumn.IndexOf(value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            CheckSchemaLoaded()
            maylColumn.Insert(index, value)
        End Sub

        Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                CheckSchemaLoaded()
                Return maylColumn.IsFixedSize
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                CheckSchemaLoaded()
                Return maylColumn.IsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' Position-based access in load order; an index outside 0 to Count - 1 throws from the
        ''' ArrayList.
        ''' </summary>
        Default Public Property Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                CheckSchemaLoaded()
                Return maylColumn.Item(index)
            End Get
            Set(ByVal Value As Object)
                CheckSchemaLoaded()
                maylColumn.Item(index) = Value
            End Set
        End Property

        Public Sub Remove(ByVal value As Object) Implements IList.Remove
            CheckSchemaLoaded()
            maylColumn.Remove(value)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            CheckSchemaLoaded()
            maylColumn.RemoveAt(index)
        End Sub
#End Region

#End Region ' Public Methods


    End Class

End Namespace
