Imports System.IO
Imports NUnit.Framework

''' <summary>A fresh local data store for a test, made from the shipped script, and the program pointed at it.</summary>
Public Module TestStore

    ''' <summary>Copies the script to a new folder; returns the Access connection string of the data file there.</summary>
    Public Function Create() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "SSWSQLAuditorData2002.sql"), Path.Combine(folder, "SSWSQLAuditorData2002.sql"))
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(folder, "SSWSQLAuditorData2002.mdb")
    End Function

    ''' <summary>Makes a store and points the program's local-data connection and rule collection at it.</summary>
    Public Function Use() As String
        Dim connectionString As String = Create()
        CYVETO.SQLAuditor.Common.Configuration.CnnStringForSSWSQLAuditorData2002 = connectionString
        CYVETO.SQLAuditor.Business.basCYVETOGeneral.gstrCnnStrAccessAuditorData = connectionString
        CYVETO.SQLAuditor.Business.basCYVETOGeneral.gRuleCollection = New CYVETO.SQLAuditor.Business.Rules.SQLAuditorRuleCollection
        Return connectionString
    End Function

    ''' <summary>Runs one statement on the store through the Jet stand-in; returns its first value.</summary>
    Public Function Scalar(ByVal connectionString As String, ByVal sql As String) As Object
        Using connection As New System.Data.OleDb.OleDbConnection(connectionString)
            connection.Open()
            Return New System.Data.OleDb.OleDbCommand(sql, connection).ExecuteScalar()
        End Using
    End Function

    Public Sub Remove(ByVal connectionString As String)
        Directory.Delete(Path.GetDirectoryName(JetStandIn.JetStore.DataFile(connectionString)), True)
    End Sub

End Module
