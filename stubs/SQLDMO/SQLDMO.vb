' Stand-in for SQL-DMO, Microsoft's COM library for SQL Server objects (there is no COM here: the
' program's CreateObject("SQLDMO.Application") makes the Application class below). Connect logs
' in to the SQL Server stand-in through SqlClient, as SQL-DMO logs in to its server, and asks it
' where its database files are; the objects are then read from the database's SQLite file
' (SqlServerStandIn.Catalog): tables, columns, keys, indexes, checks, defaults, views, triggers.
' What SQLite has no notion of (owners other than dbo, stored procedures, user-defined functions,
' types, rules and defaults, dependencies, parameters) is an empty collection or result.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite
Imports SqlServerStandIn

Namespace SQLDMO

    ''' <summary>
    ''' Connect builds the SqlClient connection string from the login settings and reads the
    ''' server's default data path and each database's cmptlevel. It then turns every *.db file in
    ''' that folder into a Database2 whose level is looked up by file name. A Database reads its
    ''' SQLite catalog only the first time Tables or Views is read, and builds each Table2 and View2
    ''' from the CatalogObject list it got. A table's constructor derives its columns, indexes,
    ''' primary and foreign keys, checks and triggers from that list, with triggers matched by
    ''' ParentTable. Each collection property hands out a new 1-based SQLObjectList over the same
    ''' stored objects.
    ''' </summary>
    Public Enum SQLDMO_COMP_LEVEL_TYPE
        SQLDMOCompLvl_Unknown = 0
        SQLDMOCompLvl_60 = 60
        SQLDMOCompLvl_65 = 65
        SQLDMOCompLvl_70 = 70
        SQLDMOCompLvl_80 = 80
    End Enum

    Public Enum SQLDMO_SCRIPT_TYPE
        SQLDMOScript_Default = 4
    End Enum

    Public Enum SQLDMO_SCRIPT2_TYPE
        SQLDMOScript2_Default = 0
        SQLDMOScript2_ExtendedProperty = 4194304
    End Enum

    Public Enum SQLDMO_DEPENDENCY_TYPE
        SQLDMODep_Parents = 0
        SQLDMODep_Children = 262144
    End Enum

    Public Enum SQLDMO_INDEX_TYPE
        SQLDMOIndex_IgnoreDupKey = 1
        SQLDMOIndex_Unique = 2
        SQLDMOIndex_Clustered = 16
        SQLDMOIndex_PadIndex = 256
        SQLDMOIndex_DRIPrimaryKey = 2048
        SQLDMOIndex_DRIUniqueKey = 4096
    End Enum

    Public Enum SQLDMO_TRIGGER_TYPE
        SQLDMOTrig_Insert = 1
        SQLDMOTrig_Update = 2
        SQLDMOTrig_Delete = 4
    End Enum

    <ProgId("SQLDMO.Application")> _
    Public Class Application
    End Class

    ''' <summary>A 1-based list of objects or names, found by position or by name.</summary>
    Public Class SQLObjectList
        Implements IEnumerable

        Private ReadOnly m_items As New List(Of Object)

        Friend Sub New(ByVal items As IEnumerable)
            For Each item As Object In items
                m_items.Add(item)
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As Object
            Get
                If TypeOf index Is String Then
                    For Each candidate As Object In m_items
                        Dim named As NamedObject = TryCast(candidate, NamedObject)
                        If named IsNot Nothing AndAlso String.Equals(named.Name, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return candidate
                    Next
                    Throw New COMException(String.Format("[SQL-DMO]The name '{0}' was not found in the collection.", index))
                End If
                ' A bad position raises List's ArgumentOutOfRangeException here, whereas SQL-DMO
                ' reports a COM error.
                Return m_items(CInt(index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function
    End Class

    ''' <summary>Rows of result sets, 1-based as SQL-DMO gives them.</summary>
    Public Class QueryResults
        Private ReadOnly m_sets As New List(Of String()())
        Private ReadOnly m_names As New List(Of String())

        Public Property CurrentResultSet() As Integer = 1

        Public ReadOnly Property ResultSets() As Integer
            Get
                Return m_sets.Count
            End Get
        End Property

        Public ReadOnly Property Rows() As Integer
            Get
                Return If(m_sets.Count = 0, 0, m_sets(CurrentResultSet - 1).Length)
            End Get
        End Property

        Public ReadOnly Property ColumnName(ByVal column As Integer) As String
            Get
                Return m_names(CurrentResultSet - 1)(column - 1)
            End Get
        End Property

        Public Function GetColumnString(ByVal row As Integer, ByVal column As Integer) As String
            Return m_sets(CurrentResultSet - 1)(row - 1)(column - 1)
        End Function

        Public Function GetColumnLong(ByVal row As Integer, ByVal column As Integer) As Integer
            Return Integer.Parse(GetColumnString(row, column))
        End Function
    End Class

    Public Class NamedObject
        Public Property Name() As String
        Public Property Owner() As String = "dbo"
        Public Property CreateDate() As String
        Public Property SystemObject() As Boolean
        Public Property ID() As Integer
        Protected m_script As String = String.Empty

        ''' <summary>
        ''' The stored SQL text is returned whatever the script flags are, and nothing is written to
        ''' ScriptFilePath, whereas SQL-DMO generates T-SQL from the ScriptType flags and writes it
        ''' to the file when one is given.
        ''' </summary>
        Public Overridable Function Script(Optional ByVal ScriptType As Object = Nothing, Optional ByVal ScriptFilePath As Object = Nothing, Optional ByVal Script2Type As Object = Nothing) As String
            Return m_script
        End Function

        Public Function EnumDependencies(Optional ByVal DependencyType As Object = Nothing) As QueryResults
            Return New QueryResults()
        End Function
    End Class

    Public Class SQLServer
        Public Property LoginTimeout() As Integer = 15
        Public Property LoginSecure() As Boolean
        Private m_folder As String
        Private m_databases As List(Of Object)

        ''' <summary>Logs in to the server; a failure reads as SQL-DMO words it.</summary>
        Public Sub Connect(Optional ByVal ServerName As Object = Nothing, Optional ByVal Login As Object = Nothing, Optional ByVal Password As Object = Nothing)
            Dim connectionString As String = String.Format("Data Source={0};Connect Timeout={1};", ServerName, Math.Max(LoginTimeout, 1))
            If LoginSecure Then
                connectionString &= "Integrated Security=SSPI"
            Else
                connectionString &= String.Format("User ID={0};Password={1}", Login, Password)
            End If
            Dim levels As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Try
                Using connection As New SqlConnection(connectionString)
                    connection.Open()
                    m_folder = CStr(New SqlCommand("SELECT SERVERPROPERTY('InstanceDefaultDataPath')", connection).ExecuteScalar())
                    Using reader As SqlDataReader = New SqlCommand("SELECT name, cmptlevel FROM master.dbo.sysdatabases", connection).ExecuteReader()
                        While reader.Read()
                            levels(reader.GetString(0)) = Convert.ToInt32(reader(1))
                        End While
                    End Using
                End Using
            Catch ex As SqlException When ex.Number = 18456 OrElse ex.Number = 18452
                Throw New COMException("[Microsoft][ODBC SQL Server Driver][SQL Server]" & ex.Message)
            Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is InvalidOperationException
                Throw New COMException("[Microsoft][ODBC SQL Server Driver][DBNETLIB]SQL Server does not exist or access denied. [DBNETLIB]ConnectionOpen (Connect()).")
            End Try
            m_databases = New List(Of Object)
            For Each file As String In Directory.GetFiles(m_folder, "*.db")
                m_databases.Add(New Database2(file, levels(Path.GetFileNameWithoutExtension(file))))
            Next
        End Sub

        Public ReadOnly Property Databases() As SQLObjectList
            Get
                Return New SQLObjectList(m_databases)
            End Get
        End Property

        Public Sub DisConnect()
            m_databases = Nothing
        End Sub

        Public Sub Close()
            m_databases = Nothing
        End Sub
    End Class

    Public Class SQLServer2
        Inherits SQLServer
    End Class

    Public Class SQLServerClass
        Inherits SQLServer2
    End Class

    Public Class Database
        Inherits NamedObject

        Private ReadOnly m_file As String
        Private ReadOnly m_level As Integer
        Private m_tables As List(Of Object)
        Private m_views As List(Of Object)

        Friend Sub New(ByVal file As String, ByVal level As Integer)
            m_file = file
            m_level = level
            Name = Path.GetFileNameWithoutExtension(file)
        End Sub

        ''' <summary>Reads the objects of the database file once, when its tables or views are first asked for.</summary>
        Private Sub Load()
            If m_tables IsNot Nothing Then Return
            m_tables = New List(Of Object)
            m_views = New List(Of Object)
            ' Every object of the database gets the file's creation time as its CreateDate,
            ' whereas SQL-DMO gives each object its own creation date.
            Dim created As String = System.IO.File.GetCreationTime(m_file).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Using connection As New SqliteConnection("Data Source=" & m_file)
                connection.Open()
                Dim objects As List(Of CatalogObject) = Catalog.Read(connection)
                For Each o As CatalogObject In objects
                    If o.Kind = "table" Then m_tables.Add(New Table2(connection, o, objects, created))
                    If o.Kind = "view" Then m_views.Add(New View2(o, objects, created))
                Next
            End Using
        End Sub

        ''' <summary>The cmptlevel that the server's sysdatabases gives the database.</summary>
        Public ReadOnly Property CompatibilityLevel() As SQLDMO_COMP_LEVEL_TYPE
            Get
                Return CType(m_level, SQLDMO_COMP_LEVEL_TYPE)
            End Get
        End Property

        Public ReadOnly Property Tables() As SQLObjectList
            Get
                Load()
                Return New SQLObjectList(m_tables)
            End Get
        End Property

        Public ReadOnly Property Views() As SQLObjectList
            Get
                Load()
                Return New SQLObjectList(m_views)
            End Get
        End Property

        Public ReadOnly Property StoredProcedures() As SQLObjectList
            Get
                Return New SQLObjectList(New StoredProcedure2() {})
            End Get
        End Property

        Public ReadOnly Property Defaults() As SQLObjectList
            Get
                Return New SQLObjectList(New Default2() {})
            End Get
        End Property

        Public ReadOnly Property Rules() As SQLObjectList
            Get
                Return New SQLObjectList(New Rule2() {})
            End Get
        End Property

        Public ReadOnly Property UserDefinedDatatypes() As SQLObjectList
            Get
                Return New SQLObjectList(New UserDefinedDatatype2() {})
            End Get
        End Property
    End Class

    Public Class Database2
        Inherits Database

        Friend Sub New(ByVal file As String, ByVal level As Integer)
            MyBase.New(file, level)
        End Sub

        Public ReadOnly Property Collation() As String
            Get
                ' A fixed collation here, whereas SQL-DMO reads it from the server, as it does for
                ' Column2.Collation.
                Return "SQL_Latin1_General_CP1_CI_AS"
            End Get
        End Property

        Public ReadOnly Property UserDefinedFunctions() As SQLObjectList
            Get
                Return New SQLObjectList(New UserDefinedFunction() {})
            End Get
        End Property
    End Class

    Public Class Table
        Inherits NamedObject

        Protected ReadOnly m_columns As New List(Of Object)
        Protected ReadOnly m_keys As New List(Of Object)
        Protected ReadOnly m_indexes As New List(Of Object)
        Protected ReadOnly m_checks As New List(Of Object)
        Protected ReadOnly m_triggers As New List(Of Object)

        Public Property DataSpaceUsed() As Integer
        Public Property Rows() As Integer
        Public Property PrimaryKey() As Key

        Friend Sub New(ByVal connection As SqliteConnection, ByVal o As CatalogObject, ByVal objects As List(Of CatalogObject), ByVal created As String)
            Name = o.Name
            ID = o.Id
            CreateDate = created
            m_script = o.Sql
            Using count As New SqliteCommand("SELECT COUNT(*) FROM [" & o.Name.Replace("]", "]]") & "]", connection)
                Rows = Convert.ToInt32(count.ExecuteScalar())
            End Using
            ' The row count is reused as the space figure, whereas SQL-DMO reports DataSpaceUsed
            ' in kilobytes.
            DataSpaceUsed = Rows
            For Each c As CatalogColumn In o.Columns
                m_columns.Add(New Column2(c))
            Next
            For Each index As CatalogIndex In o.Indexes
                Dim dmoIndex As New Index2(o, index)
                m_indexes.Add(dmoIndex)
                If index.PrimaryKey Then
                    PrimaryKey = New Key(index.Name, 1, dmoIndex.Script())
                    PrimaryKey.KeyColumns = New SQLObjectList(index.Columns)
                    m_keys.Add(PrimaryKey)
                End If
            Next
            For Each k As CatalogForeignKey In o.ForeignKeys
                Dim script As String = String.Format("ALTER TABLE [dbo].[{0}] ADD CONSTRAINT [{1}] FOREIGN KEY ([{2}]) REFERENCES [dbo].[{3}] ([{4}]){5}{6}", o.Name, k.Name, String.Join("], [", k.Columns.ToArray()), k.RefTable, String.Join("], [", k.RefColumns.ToArray()), If(k.OnUpdateCascade, " ON UPDATE CASCADE", ""), If(k.OnDeleteCascade, " ON DELETE CASCADE", ""))
                Dim key As New Key(k.Name, 3, script)
                key.KeyColumns = New SQLObjectList(k.Columns)
                key.ReferencedColumns = New SQLObjectList(k.RefColumns)
                key.ReferencedTable = String.Format("[dbo].[{0}]", k.RefTable)
                Dim referenced As CatalogObject = objects.Find(Function(x) x.Kind = "table" AndAlso x.Name.Equals(k.RefTable, StringComparison.OrdinalIgnoreCase))
                If referenced IsNot Nothing Then
                    Dim referencedKey As CatalogIndex = referenced.Indexes.Find(Function(i) i.PrimaryKey)
                    If referencedKey IsNot Nothing Then key.ReferencedKey = referencedKey.Name
                End If
                m_keys.Add(key)
            Next
            For Each check As CatalogCheck In o.Checks
                m_checks.Add(New Check() With {.Name = check.Name, .Text = check.Text, .Checked = True})
            Next
            For Each t As CatalogObject In objects
                If t.Kind = "trigger" AndAlso t.ParentTable.Equals(o.Name, StringComparison.OrdinalIgnoreCase) Then m_triggers.Add(New Trigger2(t, created))
            Next
        End Sub

        Public Shadows Function Script(Optional ByVal ScriptType As Object = Nothing, Optional ByVal ScriptFilePath As Object = Nothing, Optional ByVal NewName As Object = Nothing, Optional ByVal Script2Type As Object = Nothing) As String
            Return m_script
        End Function

        Public Function EnumReferencingKeys(Optional ByVal ReferencingTableName As Object = Nothing) As QueryResults
            ' Always empty in this stub, even when foreign keys of other tables point here,
            ' whereas SQL-DMO lists the referencing keys.
            Return New QueryResults()
        End Function

        Public ReadOnly Property Columns() As SQLObjectList
            Get
                Return New SQLObjectList(m_columns)
            End Get
        End Property

        Public ReadOnly Property Keys() As SQLObjectList
            Get
                Return New SQLObjectList(m_keys)
            End Get
        End Property

        Public ReadOnly Property Indexes() As SQLObjectList
            Get
                Return New SQLObjectList(m_indexes)
            End Get
        End Property

        Public ReadOnly Property Checks() As SQLObjectList
            Get
                Return New SQLObjectList(m_checks)
            End Get
        End Property

        Public ReadOnly Property Triggers() As SQLObjectList
            Get
                Return New SQLObjectList(m_triggers)
            End Get
        End Property
    End Class

    Public Class Table2
        Inherits Table

        Friend Sub New(ByVal connection As SqliteConnection, ByVal o As CatalogObject, ByVal objects As List(Of CatalogObject), ByVal created As String)
            MyBase.New(connection, o, objects, created)
        End Sub
    End Class

    Public Class View
        Inherits NamedObject

        Protected ReadOnly m_columns As New List(Of Object)

        Friend Sub New(ByVal o As CatalogObject, ByVal objects As List(Of CatalogObject), ByVal created As String)
            Name = o.Name
            ID = o.Id
            CreateDate = created
            m_script = o.Sql
            For Each c As CatalogColumn In o.Columns
                m_columns.Add(New Column2(c))
            Next
        End Sub

        Public Function ListColumns() As SQLObjectList
            Return New SQLObjectList(m_columns)
        End Function

        Public ReadOnly Property Indexes() As SQLObjectList
            Get
                ' Always empty here, whereas SQL-DMO lists a view's indexes and INSTEAD OF
                ' triggers when it has them.
                Return New SQLObjectList(New Index2() {})
            End Get
        End Property

        Public ReadOnly Property Triggers() As SQLObjectList
            Get
                Return New SQLObjectList(New Trigger2() {})
            End Get
        End Property
    End Class

    Public Class View2
        Inherits View

        Friend Sub New(ByVal o As CatalogObject, ByVal objects As List(Of CatalogObject), ByVal created As String)
            MyBase.New(o, objects, created)
        End Sub
    End Class

    Public Class DRIDefault
        Public Property Name() As String = String.Empty
        Public Property Text() As String = String.Empty
    End Class

    Public Class Column
        Inherits NamedObject

        Public Property Datatype() As String
        Public Property Length() As Integer
        Public Property NumericPrecision() As Integer
        Public Property NumericScale() As Integer
        Public Property IdentitySeed() As Integer
        Public Property IdentityIncrement() As Integer
        Public Property AllowNulls() As Boolean
        Public Property Identity() As Boolean
        Public Property IsRowGuidCol() As Boolean
        Public Property InPrimaryKey() As Boolean
        Public Property ComputedText() As String = String.Empty
        Public Property Rule() As String = String.Empty
        Public Property RuleOwner() As String = String.Empty
        Public Property [Default]() As String = String.Empty
        Public Property DefaultOwner() As String = String.Empty
        Public Property DRIDefault() As New DRIDefault

        Friend Sub New(ByVal c As CatalogColumn)
            Name = c.Name
            Datatype = c.TypeName
            Length = If(c.TypeName = "nvarchar" OrElse c.TypeName = "nchar", c.Precision, c.Length)
            NumericPrecision = c.Precision
            NumericScale = c.Scale
            Identity = c.Identity
            IdentitySeed = c.Seed
            IdentityIncrement = c.Increment
            AllowNulls = c.Nullable
            IsRowGuidCol = c.RowGuid
            InPrimaryKey = c.InPrimaryKey
            If c.Default IsNot Nothing Then
                DRIDefault.Text = "(" & c.Default & ")"
                DRIDefault.Name = If(c.DefaultName, String.Format("DF_{0}", c.Name))
            End If
        End Sub
    End Class

    Public Class Column2
        Inherits Column

        Friend Sub New(ByVal c As CatalogColumn)
            MyBase.New(c)
        End Sub

        Public ReadOnly Property Collation() As String
            Get
                Return If(Datatype.Contains("char") OrElse Datatype.Contains("text"), "SQL_Latin1_General_CP1_CI_AS", String.Empty)
            End Get
        End Property
    End Class

    Public Class Index
        Inherits NamedObject

        Private ReadOnly m_columns As New List(Of Object)
        Private ReadOnly m_descending As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

        Public Property StatisticsIndex() As Boolean
        Public Property FillFactor() As Integer
        Public Property NoRecompute() As Boolean
        Public Property Type() As Integer
        Public Property FileGroup() As String = "PRIMARY"
        Public Property IsOnComputed() As Boolean

        Friend Sub New(ByVal table As CatalogObject, ByVal index As CatalogIndex)
            Name = index.Name
            ' A primary key is always flagged clustered in this stub, whereas SQL-DMO reports how
            ' the index is really built.
            If index.PrimaryKey Then Type = SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIPrimaryKey Or SQLDMO_INDEX_TYPE.SQLDMOIndex_Unique Or SQLDMO_INDEX_TYPE.SQLDMOIndex_Clustered
            If index.UniqueConstraint Then Type = Type Or SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIUniqueKey
            If index.Unique Then Type = Type Or SQLDMO_INDEX_TYPE.SQLDMOIndex_Unique
            For i As Integer = 0 To index.Columns.Count - 1
                Dim c As CatalogColumn = table.Column(index.Columns(i))
                If c IsNot Nothing Then m_columns.Add(New Column2(c))
                m_descending(index.Columns(i)) = index.Descending(i)
            Next
            If index.PrimaryKey Then
                m_script = String.Format("ALTER TABLE [dbo].[{0}] ADD CONSTRAINT [{1}] PRIMARY KEY CLUSTERED ([{2}])", table.Name, index.Name, String.Join("], [", index.Columns.ToArray()))
            Else
                m_script = String.Format("CREATE {0}INDEX [{1}] ON [dbo].[{2}] ([{3}])", If(index.Unique, "UNIQUE ", ""), index.Name, table.Name, String.Join("], [", index.Columns.ToArray()))
            End If
        End Sub

        ''' <summary>The pages the index takes; the stand-in has no pages to count.</summary>
        Public ReadOnly Property SpaceUsed() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function ListIndexedColumns() As SQLObjectList
            Return New SQLObjectList(m_columns)
        End Function

        Public Function GetIndexedColumnDESC(ByVal columnName As String) As Boolean
            Dim descending As Boolean
            Return m_descending.TryGetValue(columnName, descending) AndAlso descending
        End Function
    End Class

    Public Class Index2
        Inherits Index

        Friend Sub New(ByVal table As CatalogObject, ByVal index As CatalogIndex)
            MyBase.New(table, index)
        End Sub
    End Class

    Public Class Key
        Inherits NamedObject

        Public Property Checked() As Boolean = True
        Public Property Clustered() As Boolean
        Public Property ExcludeReplication() As Boolean
        Public Property FillFactor() As Integer
        Public Property Type() As Integer
        Public Property ReferencedTable() As String = String.Empty
        Public Property ReferencedKey() As String = String.Empty
        Public Property KeyColumns() As New SQLObjectList(New String() {})
        Public Property ReferencedColumns() As New SQLObjectList(New String() {})

        Friend Sub New(ByVal keyName As String, ByVal keyType As Integer, ByVal keyScript As String)
            Name = keyName
            Type = keyType
            Clustered = keyType = 1
            m_script = keyScript
        End Sub
    End Class

    Public Class Check
        Inherits NamedObject

        Public Property Checked() As Boolean
        Public Property ExcludeReplication() As Boolean
        Public Property Text() As String
    End Class

    Public Class Trigger
        Inherits NamedObject

        Public Property Type() As Integer
        Public Property AfterTrigger() As Boolean = True

        Friend Sub New(ByVal o As CatalogObject, ByVal created As String)
            Name = o.Name
            ID = o.Id
            CreateDate = created
            m_script = o.Sql
            Dim head As String = o.Sql.Split("("c)(0).ToUpperInvariant()
            If head.Contains(" INSERT ") Then Type = Type Or SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Insert
            If head.Contains(" UPDATE ") Then Type = Type Or SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Update
            If head.Contains(" DELETE ") Then Type = Type Or SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Delete
            AfterTrigger = Not head.Contains("INSTEAD OF")
        End Sub
    End Class

    Public Class Trigger2
        Inherits Trigger

        Friend Sub New(ByVal o As CatalogObject, ByVal created As String)
            MyBase.New(o, created)
        End Sub
    End Class

    Public Class StoredProcedure
        Inherits NamedObject

        Public Property Startup() As Boolean

        Public Function EnumParameters() As QueryResults
            Return New QueryResults()
        End Function
    End Class

    Public Class StoredProcedure2
        Inherits StoredProcedure

        Public Property Encrypted() As Boolean
    End Class

    Public Class UserDefinedFunction
        Inherits StoredProcedure2

        Public Property IsDeterministic() As Boolean
        Public Property IsSchemaBound() As Boolean
        Public Property Type() As Integer

        Public Function EnumOutputs() As QueryResults
            Return New QueryResults()
        End Function
    End Class

    Public Class UserDefinedDatatype
        Inherits NamedObject

        Public Property BaseType() As String
        Public Property Rule() As String
        Public Property RuleOwner() As String
        Public Property [Default]() As String
        Public Property DefaultOwner() As String
        Public Property AllowNulls() As Boolean
        Public Property AllowIdentity() As Boolean
        Public Property Length() As Integer
        Public Property NumericPrecision() As Integer
        Public Property NumericScale() As Integer
    End Class

    Public Class UserDefinedDatatype2
        Inherits UserDefinedDatatype
    End Class

    Public Class Rule
        Inherits NamedObject

        Public Property Text() As String
    End Class

    Public Class Rule2
        Inherits Rule
    End Class

    Public Class [Default]
        Inherits NamedObject

        Public Property Text() As String
    End Class

    Public Class Default2
        Inherits [Default]
    End Class

End Namespace
