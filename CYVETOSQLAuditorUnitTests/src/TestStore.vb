Imports System.IO
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business

''' <summary>
''' Starts the program for the tests as its Sub Main does: the local data store (one for the
''' whole run), the licence check, the sample database selected and its schema refreshed.
''' </summary>
<SetUpFixture()> _
Public Class ProgramStart

    Public Shared SharedStore As String

    <OneTimeSetUp()> _
    Public Sub Start()
        SharedStore = TestStore.Create()
        TestStore.Restore()
        ' The program checks the licence on its own thread, whose principal is the Windows user's.
        System.Threading.Thread.CurrentPrincipal = New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent())
        Assert.IsTrue(CheckRego(False), "The licence check stopped the start.")
        WindowsUI.RefreshSchemaProcess.RefreshSchema()
    End Sub

    <OneTimeTearDown()> _
    Public Sub [Stop]()
        Directory.Delete(Path.GetDirectoryName(JetStandIn.JetStore.DataFile(SharedStore)), True)
    End Sub

End Class

''' <summary>A fresh local data store for a test, made from the shipped script, and the program pointed at it.</summary>
Public Module TestStore

    ''' <summary>Copies the script to a new folder; returns the Access connection string of the data file there.</summary>
    Public Function Create() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "SSWSQLAuditorData2002.sql"), Path.Combine(folder, "SSWSQLAuditorData2002.sql"))
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(folder, "SSWSQLAuditorData2002.mdb")
    End Function

    ''' <summary>Makes a store and points the program's local data, its rules and its schema cache at it.</summary>
    Public Function Use() As String
        Dim connectionString As String = Create()
        WindowsUI.Program.UseLocalDataStore(JetStandIn.JetStore.DataFile(connectionString))
        SQLServerCurr = New Schema.SQLSchemaServer(connectionString)
        Return connectionString
    End Function

    ''' <summary>Runs one statement on the store through the Jet stand-in; returns its first value.</summary>
    Public Function Scalar(ByVal connectionString As String, ByVal sql As String) As Object
        Using connection As New System.Data.OleDb.OleDbConnection(connectionString)
            connection.Open()
            Return New System.Data.OleDb.OleDbCommand(sql, connection).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Makes the store's cache hold the current sample database with one table, with no index and
    ''' one column of the given type, and loads that cache as the program's schema.
    ''' </summary>
    Public Sub CacheOneTable(ByVal connectionString As String, ByVal tableName As String, ByVal columnName As String, ByVal datatype As String, ByVal length As Integer)
        Scalar(connectionString, "INSERT INTO schemaServer (ServerName, Collation) VALUES ('SQLAUDITOR', 'SQL_Latin1_General_CP1_CI_AS')")
        Scalar(connectionString, "INSERT INTO schemaDatabases (DatabaseServer, DatabaseName, Version, Collation, DatabaseCurrent) VALUES ('SQLAUDITOR', 'SQLAuditorNorthwind', '80', 'SQL_Latin1_General_CP1_CI_AS', True)")
        Scalar(connectionString, "INSERT INTO schemaTables (Name, Owner, CreateDate, DataSpaceUsed, Rows, ID) VALUES ('" & tableName.Replace("'", "''") & "', 'dbo', '2006-01-02', 8, 4, 99)")
        Scalar(connectionString, "INSERT INTO schemaColumns (ObjectName, ObjectOwner, ObjectType, Name, [Key], Datatype, Length, [Precision], Scale, Allow_Nulls, Default_Object, [Identity], Identity_Seed, Identity_Increment, Is_RowGUID) VALUES ('" & tableName.Replace("'", "''") & "', 'dbo', 'Table', '" & columnName & "', False, '" & datatype & "', " & length & ", 0, 0, True, False, False, 0, 0, False)")
        SQLServerCurr = New Schema.SQLSchemaServer(connectionString)
    End Sub

    ''' <summary>Removes a test's store and points the program back at the run's store and the sample database.</summary>
    Public Sub Remove(ByVal connectionString As String)
        Directory.Delete(Path.GetDirectoryName(JetStandIn.JetStore.DataFile(connectionString)), True)
        Restore()
    End Sub

    Public Sub Restore()
        WindowsUI.Program.UseLocalDataStore(JetStandIn.JetStore.DataFile(ProgramStart.SharedStore))
        SQLServerCurr = New Schema.SQLSchemaServer(ProgramStart.SharedStore)
        WindowsUI.Program.SelectDatabase(Nothing)
    End Sub

End Module
