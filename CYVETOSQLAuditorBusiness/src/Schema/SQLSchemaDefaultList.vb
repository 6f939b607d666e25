Option Compare Text

Imports System.Collections.Generic

Namespace Schema
    ''' <summary>
    ''' Schema information for SQL Server Defaults.
    ''' </summary>
    Public Class SQLSchemaDefaultList
        Inherits SQLSchemaObjectBase
        Implements IEnumerable

#Region " Private Member Variables / Field / Property Bags "
        ''' <summary>
        ''' Default objects for either the whole database or one column, depending on which
        ''' constructor built the list.
        ''' </summary>
        Protected maylDefault As New ArrayList

        Protected mstrTableNameOwner As String
        Protected mstrColumnNameOwner As String

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Schema information for Default List.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

            ' This constructor leaves the table name Nothing, so LoadSchema takes the
            ' database-default branch.
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString

        End Sub


        ''' <summary>
        ''' Schema information for Column Default List.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, _
        ByVal pstrTableName As String, ByVal pstrColumnName As String)

            ' With a table and column set, LoadSchema loads only the defaults of that one column.
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrTableNameOwner = pstrTableName
            mstrColumnNameOwner = pstrColumnName

        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Returns the first default whose Name matches, ignoring case under Option Compare Text,
        ''' or Nothing if none matches.
        ''' </summary>
        Default ReadOnly Property Item(ByVal pstrDefaultName As String) _
        As SQLSchemaDefault
            Get
                Dim objDefault As SQLSchemaDefault

                CheckSchemaLoaded()

                'loop to search 
                For Each objDefault In maylDefault
                    If objDefault.Name = pstrDefaultName Then
                        Return objDefault
                    End If
                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' Database defaults are ordered by Name, while column defaults keep whatever order their
        ''' query returns. An index out of range raises ArgumentOutOfRangeException.
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) _
        As SQLSchemaDefault
            Get

                CheckSchemaLoaded()

                Return CType(maylDefault.Item(index), SQLSchemaDefault)

            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                CheckSchemaLoaded()

                Return maylDefault.Count()
            End Get
        End Property

#End Region

#Region " Public Events"
#End Region

#Region " Public Methods/Sub/Functions "

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Load schema information for Default.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Protected Overrides Function LoadSchema() As Boolean

            With Me

                Dim objDataReader As System.Data.OleDb.OleDbDataReader
                Dim objDefault As SQLSchemaDefault
                Dim objType As SQLSchemaDefaultType

                'If Default has as its Table name the empty string, then this must be a
                'Database Default
                If mstrTableNameOwner = String.Empty Then
                    ' VB's = treats Nothing as equal to String.Empty, so a list made with the
                    ' one-argument constructor lands here. Unlike the other lists, the field holds
                    ' a full query rather than a table name.
                    mstrSchemaSourceSQL = "SELECT * FROM [schemaDefaults] ORDER BY [Name]"
                    objType = SQLSchemaDefaultType.Database
                Else
                    'Otherwise this is a Column Default
                    mstrSchemaSourceSQL = String.Format("SELECT * FROM [qrySchemaColumnDefault] WHERE [TableName]='{0}' AND [ColumnName]='{1}'", Replace(mstrTableNameOwner, "'", "''"), Replace(mstrColumnNameOwner, "'", "''"))
                    ' For table O'Hara and column Qty, the query above reads WHERE
                    ' [TableName]='O''Hara' AND [ColumnName]='Qty'.
                    objType = SQLSchemaDefaultType.Column
                End If

                objDataReader = .GetSchemaDataReader(mstrSchemaSourceSQL)
                Try
                ' Clearing before the loop keeps a reload from duplicating entries.
                maylDefault.Clear()

                Do While objDataReader.Read()

                    objDefault = New SQLSchemaDefault(mstrSchemaSourceConnectionString)
                    ' Every row gets the type of the query that produced it. That type later picks
                    ' the script builder in SQLSchemaDefault.Script.
                    objDefault.Type = objType

                    If objType = SQLSchemaDefaultType.Column Then
                        'Set both the table name and the column name
                        objDefault.TableName = mstrTableNameOwner
                        ' Table and column names come from this list's owner fields, not from the
                        ' row. Database defaults leave them unset.
                        objDefault.ColumnName = mstrColumnNameOwner
                    End If

                    '' CreateDate
                    objDefault.CreateDate _
                    = Convert.ToDateTime(objDataReader("CreateDate"))

                    '' Default Name
                    objDefault.Name = Convert.ToString(objDataReader("Name"))

                    '' Default Owner
                    objDefault.Owner _
                    = Convert.ToString(objDataReader("Owner"))

                    ' The stored script is used only in the Create and Update output of database
                    ' defaults.
                    objDefault.SQLScript _
                    = Convert.ToString(objDataReader("SQLScript"))

                    '' Default Text
                    objDefault.Text = Convert.ToString(objDataReader("Text"))

                    maylDefault.Add(objDefault)

                Loop

                Finally
                objDataReader.Close()
                End Try

                mbolIsSchemaLoaded = True
                mbolIsSchemaCurrent = True

            End With

        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' The ArrayList enumerator raises InvalidOperationException if the list is reloaded
            ' while it is in use.
            CheckSchemaLoaded()
            Return maylDefault.GetEnumerator()
        End Function
#End Region

    End Class

End Namespace
