' Stand-ins for Microsoft's Exception Management and Data Access Application Blocks (not served
' by any registry): only the members the program calls, written from its callers.
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace Microsoft.ApplicationBlocks.ExceptionManagement

    Public NotInheritable Class ExceptionManager

        ''' <summary>Publishes the exception to the trace listeners and the error stream.</summary>
        Public Shared Sub Publish(ByVal exception As Exception)
            Dim text As String = String.Format("{0:u} {1}", DateTime.Now, exception)
            System.Diagnostics.Trace.WriteLine(text)
            Console.Error.WriteLine(text)
        End Sub

    End Class

End Namespace

Namespace Microsoft.ApplicationBlocks.Data

    Public NotInheritable Class SqlHelper

        Public Enum SQLServerVersion
            v2000
            v2005
        End Enum

        ''' <summary>The value of one property of a connection string, or "" when it is absent.</summary>
        Public Shared Function GetValueFromConnectionString(ByVal connectionString As String, ByVal name As String) As String
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            Dim value As Object = Nothing
            If builder.TryGetValue(name, value) Then Return CStr(value)
            Return String.Empty
        End Function

        ''' <summary>Asks the server its product version: 9 and later count as SQL Server 2005.</summary>
        Public Shared Function GetSQLServerVersion(ByVal connectionString As String) As SQLServerVersion
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Dim version As String = CStr(New SqlCommand("SELECT CAST(SERVERPROPERTY('ProductVersion') AS varchar(20))", connection).ExecuteScalar())
                If Integer.Parse(version.Split("."c)(0)) >= 9 Then Return SQLServerVersion.v2005
                Return SQLServerVersion.v2000
            End Using
        End Function

    End Class

End Namespace
