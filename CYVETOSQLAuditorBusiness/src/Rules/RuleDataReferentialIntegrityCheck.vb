Option Compare Text

Imports CYVETO.SQLAuditor.Common

Namespace Rules
    ''' <summary>
    ''' Finds foreign key values that have no matching value in the referenced column. It reads key
    ''' column pairs from the sysforeignkeys catalog, runs a NOT IN query for each pair, and writes
    ''' the findings straight into the local tblReport table.
    ''' </summary>
    Public Class RuleDataReferentialIntegrityCheck
        Inherits SQLAuditorRuleBase

        ''' <summary>
        ''' Two SQL connections are needed because the outer reader keeps the first one busy while
        ''' each pair is checked on the second. The OLE DB connection is opened and closed around
        ''' every insert.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult

            Dim SQLConnection As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
            Dim SQLConnection2 As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
            'add to the database (Access)
            Dim OLEDBConnection As New OleDb.OleDbConnection(CYVETO.SQLAuditor.Business.basCYVETOGeneral.gstrCnnStrAccessAuditorData)
            Dim ObjectID As Integer
            Dim Name As String

            Dim strSql1Start As String
            ' sysforeignkeys has one row per column of a key, so a two-column foreign key yields
            ' two rows, and each column is checked on its own.
            strSql1Start = "SELECT " & _
                " f.fkeyid AS ObjectID, OBJECT_NAME(f.fkeyid) AS ForeignTable" & _
                ", c1.name AS ForeignColumn, OBJECT_NAME(f.rkeyid) AS PrimaryTable" & _
                ", c2.name AS PrimaryColumn, USER_NAME(sysobjects.uid) AS ForeignTableOwner" & _
                ", USER_NAME(sysobjects_1.uid) AS PrimaryTableOwner " & _
                "FROM  sysforeignkeys f INNER JOIN syscolumns c1 ON f.fkey = c1.colid AND f.fkeyid = c1.id " & _
                "INNER JOIN syscolumns c2 ON f.rkeyid = c2.id AND f.rkey = c2.colid " & _
                "INNER JOIN sysobjects ON f.fkeyid = sysobjects.id INNER JOIN sysobjects sysobjects_1 ON f.rkeyid = sysobjects_1.id "

            Dim sqlCmd As New SqlClient.SqlCommand(strSql1Start, SQLConnection)
            sqlCmd.CommandTimeout = WorkingDatabaseSettings.CommandTimeout

            Dim sSql As String
            Dim strSql1End As String = ""
            Dim ForeignTable As String
            Dim ForeignColumn As String
            Dim PrimaryTable As String
            Dim PrimaryColumn As String
            Dim ForeignTableOwner As String
            Dim PrimaryTableOwner As String
            Dim OLEDBCommand As OleDb.OleDbCommand

            Try
                SQLConnection.Open()

                Dim objDataReaderMain As SqlClient.SqlDataReader = sqlCmd.ExecuteReader()

                Dim CmdMain As New SqlClient.SqlCommand()
                CmdMain.CommandTimeout = WorkingDatabaseSettings.CommandTimeout
                CmdMain.Connection = SQLConnection2

                While objDataReaderMain.Read()

                    ' fkeyid is the object id of the referencing table; it becomes the report
                    ' row's ObjectID.
                    ObjectID = CInt(objDataReaderMain("ObjectID"))
                    ForeignTableOwner = objDataReaderMain("ForeignTableOwner").ToString
                    ForeignTable = objDataReaderMain("ForeignTable").ToString
                    ForeignColumn = objDataReaderMain("ForeignColumn").ToString
                    PrimaryTable = objDataReaderMain("PrimaryTable").ToString
                    PrimaryColumn = objDataReaderMain("PrimaryColumn").ToString
                    PrimaryTableOwner = objDataReaderMain("PrimaryTableOwner").ToString

                    ' A pair with an empty owner name on either side is skipped entirely and never
                    ' reported.
                    If ForeignTableOwner <> String.Empty And PrimaryTableOwner <> String.Empty Then
                        ' Builds, for example, select [CustID] from [dbo].[Orders] where [CustID]
                        ' NOT IN (Select [ID] from [dbo].[Customers]). Every "]" in a name is
                        ' doubled so that it stays inside its brackets. NULL foreign key values
                        ' never satisfy NOT IN, so they are not returned.
                        CmdMain.CommandText = String.Format("select [{0}] from {1}[{2}] where [{3}] NOT IN (Select [{4}] from {5}[{6}])", _
                            ForeignColumn.Replace("]", "]]"), _
                            IIf(ForeignTableOwner = String.Empty, String.Empty, String.Format("[{0}].", ForeignTableOwner.Replace("]", "]]"))), _
                            ForeignTable.Replace("]", "]]"), _
                            ForeignColumn.Replace("]", "]]"), _
                            PrimaryColumn.Replace("]", "]]"), _
                            IIf(PrimaryTableOwner = String.Empty, String.Empty, String.Format("[{0}].", PrimaryTableOwner.Replace("]", "]]"))), _
                            PrimaryTable.Replace("]", "]]"))

                        Try
                            ' The connection is opened and closed for each pair, so the previous
                            ' pair's reader is gone before the next command runs on it.
                            SQLConnection2.Open()

                            Dim objDataReader As SqlClient.SqlDataReader = CmdMain.ExecuteReader()

                            While objDataReader.Read()
                                ' Values are trimmed, blank ones are dropped, and each one is
                                ' quoted and followed by a comma; orphans 7 and 9 build '7','9',
                                ' once the comma is removed below.
                                If objDataReader(ForeignColumn).ToString.Trim.Length > 0 Then
                                    strSql1End &= "'" & objDataReader(ForeignColumn).ToString.Trim & "',"
                                End If
                            End While

                            If strSql1End.Length > 0 Then
                                ' Removes only the final trailing comma.
                                strSql1End = strSql1End.Remove(strSql1End.Length - 1, 1)
                            End If
                        Finally
                            If SQLConnection2.State = ConnectionState.Open Then
                                SQLConnection2.Close()
                            End If
                        End Try

                        ' A pair with no orphan values produces no report row.
                        If strSql1End.Length > 0 Then
                            ' The name has the form Orders.CustID-->Customers.ID, without owners.
                            Name = ForeignTable & "." & ForeignColumn & "-->" & _
                                    PrimaryTable & "." & PrimaryColumn

                            ' OLE DB binds ? placeholders by the order in which the parameters are
                            ' added, not by their names, so the AddWithValue calls must follow the
                            ' column list.
                            sSql = "INSERT INTO tblReport(ObjectID,Name,CategoryID,Summary,RuleID) " & _
                                   "VALUES (?, ?, ?, ?, ?)"

                            OLEDBCommand = New OleDb.OleDbCommand(sSql, OLEDBConnection)
                            OLEDBCommand.Parameters.AddWithValue("@ObjectID", ObjectID)
                            OLEDBCommand.Parameters.AddWithValue("@Name", Name)
                            OLEDBCommand.Parameters.AddWithValue("@CategoryID", CategoryID)
                            ' Summary stores the quoted list of orphan values itself, not a count.
                            OLEDBCommand.Parameters.AddWithValue("@Summary", strSql1End)
                            OLEDBCommand.Parameters.AddWithValue("@RuleID", strRuleID)

                            Try
                                OLEDBConnection.Open()
                                OLEDBCommand.ExecuteNonQuery()
                            Finally
                                If OLEDBConnection.State = ConnectionState.Open Then
                                    OLEDBConnection.Close()
                                End If
                            End Try

                            ' Cleared here so that the next reported pair starts with an empty
                            ' list.
                            strSql1End = ""
                        End If
                    End If
                End While

                ' The rule reads back the number of tblReport rows for its RuleID and returns it
                ' only in unit-test mode.
                If IsUnitTest Then
                    sSql = "SELECT COUNT(*) FROM tblReport WHERE RuleID=?"
                    OLEDBConnection.Open()
                    Dim objCommand As New OleDb.OleDbCommand(sSql, OLEDBConnection)
                    objCommand.Parameters.AddWithValue("@RuleID", strRuleID)

                    Return New ReportGenerateResult(objCommand.ExecuteScalar)
                End If

            Finally
                If SQLConnection.State = ConnectionState.Open Then
                    SQLConnection.Close()
                End If
                If OLEDBConnection.State = ConnectionState.Open Then
                    OLEDBConnection.Close()
                End If
            End Try

        End Function


        Public Overrides Function ScriptGenerate() As String
            ' Uses the base behaviour; CanGenerateScript reports False for this rule.
            Return MyBase.ScriptGenerate()
        End Function

        Public Overrides ReadOnly Property CanGenerateScript() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                Return String.Empty
            End Get
        End Property


        ''' <summary>
        ''' No wizard exists for this rule, so the caller always gets False.
        ''' </summary>
        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
            ' No wizard for this rule.
            Return False
        End Function

        Public Overrides Sub ScriptHasBeenRun()
            ' No implementation, do nothing here
        End Sub


        Public Overrides Function IsRefreshRequired() As Boolean

            Dim refreshRequired As Boolean
            With SQLServerCurr.Databases.Current
                ' A refresh is needed when the cached schema marks either the database or its
                ' table list as out of date.
                refreshRequired = Not .IsSchemaCurrent OrElse Not .Tables.IsSchemaCurrent
            End With

            If Not refreshRequired Then
                Return False
            End If
            Return True

        End Function

    End Class


End Namespace
