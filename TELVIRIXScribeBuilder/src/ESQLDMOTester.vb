Option Strict On
Option Explicit On 

Imports System.Windows.Forms

''' <summary>
''' Results of a connection probe, from a missing component through the failure kinds to OK; the
''' probe returns exactly one of them.
''' </summary>
Public Enum ESQLDMOTester
	SQLDMONotRegister = 0
	UseSMOConnectToSQLServer2005
	ConnectTimeout
	LoginFailed
	ProtocolRequired
	Unknown
	OK
 End Enum
 Public Module SQLDMOWorker
   ''' <summary>
   ''' Holds the text of the most recent connection failure; a successful probe leaves it
   ''' unchanged.
   ''' </summary>
   Public LastExceptionMessage As String = String.Empty

   Public Function TestConnect(ByVal DatabaseServerName As String, ByVal UserID As String, ByVal Password As String, ByVal IntegratedSecurity As String) As ESQLDMOTester
     Dim objSQLDMO As SQLDMO.SQLServer
     Dim objApplication As Object
     ' Any failure creating the application object ends the probe as SQLDMONotRegister, before
     ' any connection is tried.
     Try
       objApplication = CreateObject("SQLDMO.Application")
     Catch ex As Exception
       Return ESQLDMOTester.SQLDMONotRegister
     End Try

     'make the connection

     objSQLDMO = Nothing

     Try
       objSQLDMO = New SQLDMO.SQLServerClass()
       objSQLDMO.LoginTimeout = CYVETO.SQLAuditor.Common.Configuration.ConnectionTimeout

       ' Integrated security uses the Windows login and ignores UserID and Password.
       If IsUsingSSPIConnection(IntegratedSecurity) Then
         objSQLDMO.LoginSecure = True

         ' Only the integrated path rewrites local aliases to the loopback address.
         DatabaseServerName = AdjustDataSource(DatabaseServerName)

         objSQLDMO.Connect(DatabaseServerName)

       Else
         objSQLDMO.LoginSecure = False
         objSQLDMO.Connect(DatabaseServerName, UserID, Password)
       End If

       ' Reaching the final return means both the connect and the close succeeded.
       objSQLDMO.Close()
     Catch ex As Exception
       LastExceptionMessage = ex.Message
       ' A SQL Server 2005 server must be reached through SMO
       If ex.Message.ToLower.IndexOf("To connect to this server you must use SQL Server Management Studio or SQL Server Management Objects".ToLower) >= 0 Then
         Return ESQLDMOTester.UseSMOConnectToSQLServer2005
       ElseIf ex.Message.IndexOf("EXCEPTION_ACCESS_VIOLATION") >= 0 Then
         Return ESQLDMOTester.UseSMOConnectToSQLServer2005
       ElseIf ex.Message.IndexOf("Timeout expired") >= 0 Then
         Return ESQLDMOTester.ConnectTimeout
       ElseIf ex.Message.IndexOf("Login failed for user") > 0 Then
         Return ESQLDMOTester.LoginFailed
       ElseIf ex.Message.IndexOf("[DBNETLIB]ConnectionOpen (Connect())") > 0 Then
         Return ESQLDMOTester.ProtocolRequired
       Else
         ' Any error not matched above is shown to the user with the server name, the message and
         ' the inner exception, titled with the product name and its major.minor version.
         MessageBox.Show(String.Format( _
         "Failed to login to Server {0}:{1}{1}{2}{1}{3}", _
         DatabaseServerName, _
         Environment.NewLine, _
         ex.Message, ex.InnerException), _
         Application.ProductName & " " & New Version(Application.ProductVersion).ToString(2), _
         MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         Return ESQLDMOTester.Unknown
       End If
     End Try

     Return ESQLDMOTester.OK
   End Function

   Public Function AdjustDataSource(ByVal dataSource As String) As String
     If dataSource.StartsWith(".") Then
       dataSource = _
         String.Format("127.0.0.1{0}", _
           IIf(dataSource.Length > 1, dataSource.Substring(1), String.Empty))
     ElseIf dataSource.ToLower.StartsWith("(local)") Then
       dataSource = _
         String.Format("127.0.0.1{0}", _
           IIf(dataSource.Length > 7, dataSource.Substring(7), String.Empty))
     End If
     Return dataSource
   End Function

   Public Function IsUsingSSPIConnection(ByVal integrateSecurity As String) As Boolean
     ' The test ignores case, so "sspi" counts as integrated security, while a value such as
     ' "true" selects SQL login.
     Return integrateSecurity.ToUpper = "SSPI"
   End Function

 End Module
