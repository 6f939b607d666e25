' Scans every table of the current database and reports those whose key is a single integer column
' without IDENTITY, one report row per table. ScriptGenerate then reads the stored report rows
' back and turns each into a PRINT line. The script therefore reflects only what the last report
' run stored.
Option Compare Text

Imports CYVETO.SQLAuditor.Common

Namespace Rules

    ''' <summary>
    ''' Reports the tables whose primary key is one integer column that is not an identity column.
    ''' SQL Server cannot give an existing column the IDENTITY property, so the script lists the
    ''' columns to rebuild.
    ''' </summary>
    Public Class RuleDataTypeIntegerPrimaryKeyToIdentity
        Inherits SQLAuditorRuleBase

        ''' <summary>
        ''' These are compared with the lowercased data type, so a name like "INT" still matches.
        ''' </summary>
        Private Shared ReadOnly IntegerTypes As String() = {"tinyint", "smallint", "int", "bigint"}

        Public Overrides Function ReportGenerate() As ReportGenerateResult
            Dim count As Integer = 0
            For Each t As SQLSchemaTable In SQLServerCurr.Databases.Current.Tables
                Dim key As SQLSchemaColumn = Nothing
                Dim keyColumns As Integer = 0
                For Each c As SQLSchemaColumn In t.Columns
                    If c.IsKey Then
                        keyColumns += 1
                        key = c
                    End If
                Next
                ' Tables with no key column or with a composite key are skipped. Because
                ' keyColumns = 1 is tested first, key is never Nothing when its members are read.
                If keyColumns = 1 AndAlso Not key.IsIdentity AndAlso Array.IndexOf(IntegerTypes, key.Datatype.ToLower) >= 0 Then
                    count += 1
                    ' For example, dbo.Orders keyed on OrderID of type int gives
                    ' "[dbo].[Orders].[OrderID] is an int primary key without IDENTITY".
                    InsertReportRow(t.ID, key.Name, String.Format("[{0}].[{1}].[{2}] is an {3} primary key without IDENTITY", t.Owner, t.Name, key.Name, key.Datatype), t.Name, key.Datatype)
                End If
            Next
            Return New ReportGenerateResult(count)
        End Function

        Public Overrides Function ScriptGenerate() As String
            Dim script As SQLScript = GetSQLScirptBuilder()
            script.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)
            ' Only PRINT statements are emitted, so running the script alters no table.
            For Each row As RAD.Data.tblReportDataSet.tblReportRow In GetReportTable()
                script.AppendPrintStatement(String.Format("Rebuild table [{0}] with [{1}] {2} IDENTITY(1,1)", row.ParentName, row.Name, row.ObjectName))
            Next
            script.AppendFooter()
            Return script.ToString()
        End Function

    End Class

End Namespace
