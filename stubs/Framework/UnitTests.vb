' Stand-ins for the maker's test helpers, CYVETO.Framework.UnitTests and the database
' configuration of CYVETO.Framework.Data.SqlServer (not served by any registry): only the members
' the unit tests call, written from their callers.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions

Namespace CYVETO.Framework.Data.SqlServer

    ''' <summary>Where a database's scripts are and what to deploy from them.</summary>
    Public Class DBConfig
        Public Property ConnectionBuilder() As New SqlConnectionStringBuilder()
        Public Property CreateScriptsPath() As String
        Public Property UpgradeScriptsPath() As String
        Public Property SampleScriptsPath() As String
        Public Property NewDatabaseName() As String
        Public Property SampleDatabaseName() As String
        Public Property DatabaseNamePlaceholder() As String
        Public Property IsDatabaseNameEnforced() As Boolean
        Public Property IsSampleDatabaseNameEnforced() As Boolean
        Public Property ShouldCreateSamples() As Boolean
        Public Property IsNew() As Boolean
    End Class

End Namespace

Namespace CYVETO.Framework.UnitTests

    ''' <summary>Checks that every assembly an assembly references can be loaded.</summary>
    Public Class ReferencedAssemblyTester
        Public ReadOnly Property IgnoreAssemblyNames() As New List(Of String)
        Public Property ErrorMessage() As String = String.Empty

        Public Function Test(ByVal target As Assembly) As Boolean
            Dim failures As New StringBuilder()
            For Each reference As AssemblyName In target.GetReferencedAssemblies()
                If IgnoreAssemblyNames.Contains(reference.FullName) Then Continue For
                Try
                    Assembly.Load(reference)
                Catch ex As Exception
                    failures.AppendLine(reference.FullName & ": " & ex.Message)
                End Try
            Next
            ErrorMessage = failures.ToString()
            Return failures.Length = 0
        End Function
    End Class

    ''' <summary>
    ''' Deploys a database from its scripts to the server of the configuration's connection, checks
    ''' that it is there, and removes it again; "Test succeeded" or what went wrong.
    ''' </summary>
    Public Class DataBaseConfigTester

        Public Function DeployReconcileTester(ByVal config As CYVETO.Framework.Data.SqlServer.DBConfig) As String
            Dim server As New SqlConnectionStringBuilder(config.ConnectionBuilder.ConnectionString)
            server.InitialCatalog = "master"
            Try
                Using connection As New SqlConnection(server.ConnectionString)
                    connection.Open()
                    If DatabaseExists(connection, config.NewDatabaseName) Then Run(connection, String.Format("DROP DATABASE [{0}]", config.NewDatabaseName))
                    If config.IsNew Then Run(connection, String.Format("CREATE DATABASE [{0}]", config.NewDatabaseName))
                    Run(connection, String.Format("USE [{0}]", config.NewDatabaseName))
                    RunScripts(connection, If(config.IsNew, config.CreateScriptsPath, config.UpgradeScriptsPath), config.DatabaseNamePlaceholder, config.NewDatabaseName)
                    If config.ShouldCreateSamples Then RunScripts(connection, config.SampleScriptsPath, config.DatabaseNamePlaceholder, config.SampleDatabaseName)
                    Run(connection, "USE [master]")
                    If Not DatabaseExists(connection, config.NewDatabaseName) Then Return String.Format("Database {0} was not deployed.", config.NewDatabaseName)
                    Run(connection, String.Format("DROP DATABASE [{0}]", config.NewDatabaseName))
                End Using
                Return "Test succeeded"
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Shared Function DatabaseExists(ByVal connection As SqlConnection, ByVal name As String) As Boolean
            Dim command As New SqlCommand("SELECT COUNT(*) FROM master..sysdatabases WHERE name = @name", connection)
            command.Parameters.AddWithValue("@name", name)
            Return Convert.ToInt32(command.ExecuteScalar()) > 0
        End Function

        Private Shared Sub Run(ByVal connection As SqlConnection, ByVal sql As String)
            Call New SqlCommand(sql, connection).ExecuteNonQuery()
        End Sub

        ''' <summary>Runs the scripts of a folder in name order, batch by batch ("GO" lines split them).</summary>
        Private Shared Sub RunScripts(ByVal connection As SqlConnection, ByVal folder As String, ByVal placeholder As String, ByVal database As String)
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return
            Dim files As String() = Directory.GetFiles(folder, "*.sql")
            Array.Sort(files, StringComparer.OrdinalIgnoreCase)
            For Each file As String In files
                Dim script As String = System.IO.File.ReadAllText(file)
                If Not String.IsNullOrEmpty(placeholder) Then script = script.Replace(placeholder, database)
                For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim().Length > 0 Then Run(connection, batch)
                Next
            Next
        End Sub

    End Class

End Namespace
