Option Compare Text
Option Strict On

Imports Microsoft.ApplicationBlocks.Data
Imports CYVETO.Framework.Utilities
Imports CYVETO.SQLAuditor.Common

''' <summary>
''' Holds process-wide shared state for the working connection; the constructor is private, so the
''' class is used only through its shared members.
''' </summary>
Public Class WorkingDatabaseSettings
  Private Shared m_strCnnStringSQLServer As String
  Private Shared m_strServerName As String
  Private Shared m_strDatabaseName As String
  ''' <summary>
  ''' Both timeouts take their starting values from Configuration when the type is first used and
  ''' can then be changed independently.
  ''' </summary>
  Private Shared m_intCommandTimeout As Integer = Configuration.CommandTimeout
  Private Shared m_intConnectionTimeout As Integer = Configuration.ConnectionTimeout

  Private Sub New()
    'Hide the constructor
  End Sub

  Shared Sub New()

    'Force this component to refresh the connection strings from the Config File
    m_strCnnStringSQLServer = Configuration.CurrentConnectionString
    m_strServerName = String.Empty
    m_strDatabaseName = String.Empty
  End Sub

  Public Shared Property CnnString() As String
    Get
      Return m_strCnnStringSQLServer
    End Get
    Set(ByVal Value As String)
      ' Replace works on non-overlapping pairs, so three spaces become two on the first pass and
      ' one on the next; the loop repeats until no pair is left.
      While Value.IndexOf("  ") > 0
        Value = Value.Replace("  ", " ")
      End While
      While Value.IndexOf(" =") > 0
        Value = Value.Replace(" =", "=")
      End While
      ' "Data Source  =  x" becomes "Data Source = x" after the first loop, then "Data Source=x"
      ' after these two.
      While Value.IndexOf("= ") > 0
        Value = Value.Replace("= ", "=")
      End While

      ' rad.data connection does not understand "Provider" property
      Dim cnn As New ConnectionString(Value)
      cnn.PropertyRemove("provider")

      ' Trims spaces first and then semicolons, so a trailing ";" is dropped; clearing the server
      ' name makes ServerName query the new server.
      m_strCnnStringSQLServer = cnn.ConnectionString.Trim(New Char() {" "c}).Trim(New Char() {";"c})
      m_strServerName = String.Empty
      m_strDatabaseName = String.Empty
    End Set
  End Property

  Public Shared Property CommandTimeout() As Integer
    Get
      Return m_intCommandTimeout
    End Get
    Set(ByVal Value As Integer)
      m_intCommandTimeout = Value
    End Set
  End Property

  Public Shared Property ConnectionTimeout() As Integer
    Get
      Return m_intConnectionTimeout
    End Get
    Set(ByVal Value As Integer)
      m_intConnectionTimeout = Value
    End Set
  End Property

  Public Shared ReadOnly Property DatabaseName() As String
    Get
      ' Read from the connection string on every call, not cached; single quotes are doubled for
      ' use in a SQL literal, so a'b becomes a''b.
      Dim strDatabaseName As String = SqlHelper.GetValueFromConnectionString(m_strCnnStringSQLServer, "Initial Catalog")
      strDatabaseName = strDatabaseName.Replace("'", "''")
      Return strDatabaseName
    End Get
  End Property

  Public Shared ReadOnly Property ServerName() As String
    Get
      ' An empty value means the name has not been fetched yet, either before the first call or
      ' after CnnString was changed.
      If m_strServerName = String.Empty Then
        m_strServerName = GetLocalServerName(m_strCnnStringSQLServer)
      End If
      Return m_strServerName
    End Get
  End Property

  Private Shared Function GetLocalServerName(ByVal pstrCnnStringSQLServer As String) As String
    Dim cnSQL As New SqlClient.SqlConnection(pstrCnnStringSQLServer)
    ' @@SERVERNAME is the name the server reports for itself, which can differ from the alias
    ' written in the connection string.
    Dim sSQL As String = "SELECT @@SERVERNAME"
    Dim cmdSQL As New SqlClient.SqlCommand(sSQL, cnSQL)
    Dim dbServerName As Object
    Dim strServerName As String
    Try
      cnSQL.Open()
      dbServerName = cmdSQL.ExecuteScalar
      strServerName = dbServerName.ToString()
      Return strServerName
    Finally
      ' The connection is closed even when Open or the query throws; the exception still reaches
      ' the caller of ServerName.
      cnSQL.Close()
    End Try
  End Function
End Class
