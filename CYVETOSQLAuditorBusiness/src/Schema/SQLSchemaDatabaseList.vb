Option Compare Text

Imports System.Runtime.Remoting

Namespace Schema
    ''' <summary>
    ''' Schema information for SQL Server Database 
    ''' in a SQL Server Instance.
    ''' </summary>
    Public Class SQLSchemaDatabaseList
        Inherits SQLSchemaObjectBase
        Implements IEnumerable

#Region " Private Member Variables / Field / Property Bags "
        ''' <summary>
        ''' Database objects for the owning server in DatabaseName order. The list is cleared and
        ''' refilled by LoadSchema.
        ''' </summary>
        Protected maylDatabase As New ArrayList

        'possible current database
        Protected mdbCurrent As SQLSchemaDatabase

        ''' <summary>
        ''' Server name that filters the repository rows on the DatabaseServer column.
        ''' </summary>
        Protected mstrServerNameOwner As String

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Schema information for SQL Server Database 
        ''' in a SQL Server Instance.
        ''' </summary>
        ''' <param name="pstrServerNameOwner">Name of the server.</param>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, _
        ByVal pstrServerNameOwner As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrServerNameOwner = pstrServerNameOwner

            mstrSchemaSourceSQL = "schemaDatabases"
        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Returns the first database whose Name matches, ignoring case under Option Compare Text,
        ''' or Nothing if none matches. Reading Name on each item runs that item's own
        ''' CheckSchemaLoaded.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal pstrDBName As String) As SQLSchemaDatabase
            Get
                Dim objDatabase As SQLSchemaDatabase

                CheckSchemaLoaded()

                'loop to search 
                For Each objDatabase In maylDatabase
                    If objDatabase.Name = pstrDBName Then
                        Return objDatabase
                    End If
                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' Position follows the ORDER BY [DatabaseName] of the load query. An index outside 0 to
        ''' Count - 1 raises ArgumentOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal pintDBIndex As Integer) _
        As SQLSchemaDatabase

            Get

                CheckSchemaLoaded()

                Return CType(maylDatabase.Item(pintDBIndex), SQLSchemaDatabase)

            End Get

        End Property

        Public Property ServerNameOwner() As String
            Get
                CheckSchemaLoaded()
                Return mstrServerNameOwner
            End Get
            Set(ByVal Value As String)
                mstrServerNameOwner = Value
            End Set
        End Property

        ''' <summary>
        ''' Nothing until a loaded row has DatabaseCurrent set.
        ''' </summary>
        Public ReadOnly Property Current() As SQLSchemaDatabase
            Get
                CheckSchemaLoaded()

                Return mdbCurrent
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                CheckSchemaLoaded()

                Return maylDatabase.Count()
            End Get
        End Property

#End Region

#Region " Public Events"
#End Region

#Region " Public Methods/Sub/Functions "
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Load schema information for databases.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Protected Overrides Function LoadSchema() As Boolean

            With Me

                Dim objDataReader As System.Data.OleDb.OleDbDataReader

                ' Apostrophes in the server name are doubled to keep the literal intact. For
                ' example, O'Hara\SQL becomes 'O''Hara\SQL'.
                objDataReader = .GetSchemaDataReader("SELECT * FROM [" & _
                mstrSchemaSourceSQL & "] WHERE DatabaseServer = '" & _
                Replace(mstrServerNameOwner, "'", "''") & "' ORDER BY [DatabaseName]")

                Dim objDatabase As SQLSchemaDatabase

                maylDatabase.Clear()
                mdbCurrent = Nothing

                Try
                Do While objDataReader.Read()

                    ' Each row becomes a new SQLSchemaDatabase. Its constructor builds its name
                    ' caches before any of the setters below run.
                    objDatabase = New SQLSchemaDatabase(mstrSchemaSourceConnectionString)

                    ' Convert.ToBoolean throws on DBNull, so DatabaseCurrent must hold a value in
                    ' every row. A null string column such as Collation becomes an empty string.
                    objDatabase.Collation _
                    = Convert.ToString(objDataReader("Collation"))

                    '' DatabaseCurrent
                    objDatabase.IsCurrentDatabase _
                    = Convert.ToBoolean(objDataReader("DatabaseCurrent"))

                    '' Database Name
                    objDatabase.Name _
                    = Convert.ToString(objDataReader("DatabaseName"))

                    '' Database Owner
                    objDatabase.ServerName _
                    = Convert.ToString(objDataReader("DatabaseServer"))

                    '' LastProcessedDate
                    If objDataReader("LastProcessedDate") Is DBNull.Value Then
                        ' Assigning Nothing to a DateTime gives DateTime.MinValue, which stands
                        ' for a database with no processing date.
                        objDatabase.LastProcessedDate = Nothing
                    Else
                        objDatabase.LastProcessedDate _
                        = Convert.ToDateTime(objDataReader("LastProcessedDate"))
                    End If

                    '' SecondsAverage
                    If objDataReader("SecondsAverage") Is DBNull.Value Then
                        ' A null counter becomes 0 instead of reaching Convert.ToInt32, which
                        ' throws on DBNull.
                        objDatabase.SecondsAverage = 0
                    Else
                        objDatabase.SecondsAverage _
                        = Convert.ToInt32(objDataReader("SecondsAverage"))
                    End If

                    '' TimesProcessed
                    If objDataReader("TimesProcessed") Is DBNull.Value Then
                        objDatabase.TimesProcessed = 0
                    Else
                        objDatabase.TimesProcessed _
                        = Convert.ToInt32(objDataReader("TimesProcessed"))
                    End If

                    ' internal version
                    objDatabase.CompatibilityLevel = _
                    Convert.ToString(objDataReader("Version"))

                    maylDatabase.Add(objDatabase)

                    If objDatabase.IsCurrentDatabase Then
                        ' Rows arrive in name order. If several are flagged current, the last one
                        ' read is kept, e.g. "Sales" over "Archive".
                        mdbCurrent = objDatabase
                    End If

                Loop

                Finally
                objDataReader.Close()
                End Try

                ' The list counts as loaded only once every row has been read.
                mbolIsSchemaLoaded = True
                mbolIsSchemaCurrent = True

            End With

        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' The ArrayList enumerator raises InvalidOperationException if the list is reloaded
            ' during iteration.
            CheckSchemaLoaded()
            Return maylDatabase.GetEnumerator()
        End Function

#End Region

    End Class

End Namespace
