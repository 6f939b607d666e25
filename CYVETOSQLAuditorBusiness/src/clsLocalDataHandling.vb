Imports CYVETO.SQLAuditor.RAD.Data.tblRuleDataSet
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.RAD.Common
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Partial Public Module clsLocalDataHandling

#Region " Options "

    ''' <summary>
    ''' Both getters and setters in this region go straight to Common.Configuration; nothing here
    ''' reads or writes the Access database.
    ''' </summary>
    Public Function GetStandardProcDescription() As String
        Return Common.Configuration.StandardProcDescription
    End Function

    Public Function UpdatedStandardProcDescription(ByVal strDescription As String) As Boolean
        Common.Configuration.StandardProcDescription = strDescription
        Return True
    End Function

    Public Function GetStandardProcDescriptionRegex() As String
        Return Common.Configuration.StandardProcDescriptionRegex
    End Function

    ''' <summary>
    ''' The regex text is stored unchecked and the result is always True.
    ''' </summary>
    Public Function UpdatedStandardProcDescriptionRegex(ByVal strDescription As String) As Boolean
        Common.Configuration.StandardProcDescriptionRegex = strDescription
        Return True
    End Function


#End Region

    ''' <summary>
    ''' Counts tblReport rows on a fresh connection to the auditor Access database; an error from
    ''' Open or the query propagates after Finally closes the connection.
    ''' </summary>
    Public Function IsReportAvailable() As Boolean
        Dim cnn As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmd As New OleDbCommand("SELECT COUNT(*) FROM tblReport", cnn)
        Dim NumOfRows As Integer
        Try

            cnn.Open()
            NumOfRows = cmd.ExecuteScalar
            ' A non-zero count converts to True; with zero the function ends without a Return and
            ' yields False, the Boolean default.
            If NumOfRows Then
                Return True
            End If
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function

End Module
