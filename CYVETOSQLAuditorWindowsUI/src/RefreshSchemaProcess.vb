Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Common
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports TELVIRIX.Scribe.Builder

''' <summary>The schema refresh of the working database and the processing of the selected rules.</summary>
Public Class RefreshSchemaProcess

    ''' <summary>
    ''' Refreshes the schema cache when asked (otherwise works on the cache as it stands), then
    ''' processes the selected rules: Yes when both succeed, No when processing stopped, Abort on
    ''' a failure.
    ''' </summary>
    Public Shared Function RefreshSchemaAndProcessRuleForUnitTest(ByVal refresh As Boolean, ByVal isUnitTest As Boolean) As DialogResult
        Try
            If refresh Then
                RefreshSchema()
            Else
                SQLServerCurr = New SQLSchemaServer(gstrCnnStrAccessAuditorData)
            End If
            Dim started As DateTime = DateTime.Now
            Dim processed As Boolean = New RulesEngine().ProcessRules(isUnitTest)
            gLastRuleExecuteTimeTaken = DateTime.Now - started
            Return If(processed, DialogResult.Yes, DialogResult.No)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return DialogResult.Abort
        End Try
    End Function

    ''' <summary>
    ''' Builds the DataSet of the working database's objects over SQL-DMO, saves it to the schema
    ''' cache of the local data store, fills the tables it does not hold (schemaServer, schemaKeys,
    ''' schemaDatabases) from the T-SQL of tblRuleSQL, marks the database current and loads the
    ''' cache as SQLServerCurr.
    ''' </summary>
    Public Shared Sub RefreshSchema()
        Dim started As DateTime = DateTime.Now
        Dim login As String() = SqlDmoLogin()

        MSSQL.HasCanceled = False
        Dim schema As DataSet = New DataSetBuilder().BuildDataSet(login(0), WorkingDatabaseSettings.DatabaseName, login(1), login(2), login(3))
        If schema Is Nothing Then Throw New ApplicationException("The schema refresh was cancelled.")

        clsLocalDataHandling.SchemaSaveToAccessDatabase(schema)
        clsLocalDataHandling.PopulateSchemaTable("schemaServer", "SchemaServer", SQLSchemaServer.SERVERVERSIONALL, True)
        clsLocalDataHandling.PopulateSchemaTable("schemaKeys", "SchemaKeys", SQLSchemaServer.SERVERVERSIONALL, True)
        clsLocalDataHandling.PopulateSchemaTable("schemaDatabases", "SchemaDatabases", SQLSchemaServer.SERVERVERSIONALL, True)
        Dim elapsed As TimeSpan = DateTime.Now - started
        clsLocalDataHandling.SchemaDatabasesTimeUpdate(schema.Tables("Databases"), elapsed)
        SQLServerCurr = New SQLSchemaServer(gstrCnnStrAccessAuditorData)

        Configuration.SetSchemaDatabaseTime(WorkingDatabaseSettings.ServerName & "." & WorkingDatabaseSettings.DatabaseName, elapsed)
        If Configuration.IsSampleDatabaseSelected Then Configuration.HasRefreshSchemaForSampleDatabase = True
        UsageLogManager.SendUsageLoggingSchemaRefresh(elapsed)
    End Sub

    ''' <summary>Tests the SQL-DMO login that the refresh uses.</summary>
    Public Shared Function TestConnect() As ESQLDMOTester
        Dim login As String() = SqlDmoLogin()
        Return SQLDMOWorker.TestConnect(login(0), login(1), login(2), login(3))
    End Function

    ''' <summary>The SQL-DMO login of the working connection string: server, login, password, integrated security.</summary>
    Private Shared Function SqlDmoLogin() As String()
        Dim connection As New ConnectionString(WorkingDatabaseSettings.CnnString)
        Return New String() {connection.PropertyValue("Data Source", Configuration.ServerNameDefaultValue), connection.PropertyValue("User ID", String.Empty), _
            connection.PropertyValue("Password", String.Empty), connection.PropertyValue("Integrated Security", String.Empty)}
    End Function

End Class
