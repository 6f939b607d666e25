Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports CYVETO.SQLAuditor.Business

''' <summary>Helpers of the unit tests that run SQL on the working database.</summary>
Public Module UnitTestUtility

    ''' <summary>Runs a script batch by batch ("GO" lines split them) on the working database; "" on success, else the error.</summary>
    Public Function RunScript(ByVal script As String) As String
        Try
            Using connection As New SqlConnection(WorkingDatabaseSettings.CnnString)
                connection.Open()
                For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim().Length > 0 Then Call New SqlCommand(batch, connection).ExecuteNonQuery()
                Next
            End Using
            Return String.Empty
        Catch ex As SqlException
            Return ex.Message
        End Try
    End Function

End Module
