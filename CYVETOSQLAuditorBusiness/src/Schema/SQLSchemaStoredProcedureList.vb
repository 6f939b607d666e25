Option Compare Text

Imports System.Data.OleDb

Namespace Schema

    ''' <summary>
    ''' Collection of all stored procedures in the schema store, ordered by name and built on first
    ''' use through CheckSchemaLoaded.
    ''' </summary>
    Public Class SQLSchemaStoredProcedureList
        Inherits SQLSchemaObjectBase
        Implements Collections.IEnumerable

        '//
        '// Data Members
        '//

        Protected maylStoredProcedure As New ArrayList

        '//
        '// Constructors
        '//

        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaStoredProcedures"
        End Sub


        '//
        '// Properties
        '//
        Default Public ReadOnly Property Item(ByVal pstrSPName As String) As SQLSchemaStoredProcedure
            Get
                CheckSchemaLoaded()
                For Each childItem As SQLSchemaStoredProcedure In maylStoredProcedure
                    ' The first procedure whose name matches is returned. Option Compare Text
                    ' makes the comparison ignore case, and no match returns Nothing.
                    If childItem.Name = pstrSPName Then
                        Return childItem
                    End If
                Next
                Return Nothing
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal pintDBIndex As Integer) As SQLSchemaStoredProcedure
            Get
                CheckSchemaLoaded()
                ' An index outside 0 to Count-1 makes the ArrayList throw
                ' ArgumentOutOfRangeException.
                Return CType(maylStoredProcedure(pintDBIndex), SQLSchemaStoredProcedure)
            End Get
        End Property
        Public ReadOnly Property Count() As Integer
            Get
                CheckSchemaLoaded()
                Return maylStoredProcedure.Count
            End Get
        End Property

        '//
        '// Methods
        '//

        Protected Overrides Function LoadSchema() As Boolean


            Dim drData As OleDbDataReader = GetSchemaDataReader("SELECT * FROM [schemaStoredProcedures] ORDER BY [Name]")
            ' The list is cleared only after the reader is obtained, so a failing query leaves the
            ' previous list in place.
            maylStoredProcedure.Clear()

            Dim SchemaStoredProcedure As SQLSchemaStoredProcedure
            Try
            While drData.Read
                SchemaStoredProcedure = New SQLSchemaStoredProcedure(mstrSchemaSourceConnectionString)
                SchemaStoredProcedure.ID = Convert.ToInt32(drData("ID"))
                SchemaStoredProcedure.Name = Convert.ToString(drData("Name"))
                ' Owner must be set before the next line, which reads it back and passes it to
                ' GetNameFromSQLScript. That read goes through the new object's CheckSchemaLoaded,
                ' and that object's LoadSchema only sets flags.
                SchemaStoredProcedure.Owner = Convert.ToString(drData("Owner"))
                ' The name is taken from the raw script text and then trimmed; SQLScript is
                ' assigned afterwards through its trimming setter.
                SchemaStoredProcedure.NameInSQLScript = GetNameFromSQLScript(Convert.ToString(drData("SQLScript")), DatabaseObjectType.Proc, SchemaStoredProcedure.Owner).Trim
                ' A DBNull in CreateDate, ID, Encrypted or StartUp makes the Convert call throw,
                ' which ends the load before the flags are set.
                SchemaStoredProcedure.CreateDate = Convert.ToDateTime(drData("CreateDate"))
                SchemaStoredProcedure.IsEncrypted = Convert.ToBoolean(drData("Encrypted"))
                SchemaStoredProcedure.IsStartUp = Convert.ToBoolean(drData("StartUp"))
                SchemaStoredProcedure.SQLScript = Convert.ToString(drData("SQLScript"))
                maylStoredProcedure.Add(SchemaStoredProcedure)
            End While
            Finally
                drData.Close()
            End Try

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            CheckSchemaLoaded()
            Return maylStoredProcedure.GetEnumerator
        End Function

    End Class

End Namespace
