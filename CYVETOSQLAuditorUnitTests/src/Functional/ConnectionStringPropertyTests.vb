Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Common

Namespace Functional
<TestFixture()> _
Public Class ConnectionStringPropertyTests

    ''' <summary>
    ''' One sample value for each property the tests look up. Keys are mixed case here but requested
    ''' in lower case below, so the tests expect PropertyValue to match names regardless of case.
    ''' </summary>
    Dim connString As String = _
                "Provider=SQLOLEDB.1;Integrated Security=SSPI;" & _
                "Persist Security Info=False;Initial Catalog=TempDb;" & _
                "Data Source=(local);Connection Timeout=5;" & _
                "Command Timeout=30;Extention Properties=""Pooling=False"""
    ''' <summary>
    ''' Cached parsed instance. GetConnectionString creates it on first use and returns the same
    ''' object on every later call in this fixture instance.
    ''' </summary>
    Dim conn As ConnectionString

    <SetUp()> _
    Public Sub Setup()

    End Sub

    Private Function GetConnectionString() As ConnectionString
        If conn Is Nothing Then
            conn = New ConnectionString(connString)

        End If

        Return conn
    End Function

    <Test()> _
    Public Sub TestCommandTimeoutValue()
        Dim commandTimeout = 30

        ' PropertyValue is called with the lower-case name and an empty second argument. Its
        ' result is converted with CInt so it can be compared with the integer 30.
        Dim commandTimeoutInConnString = CInt(GetConnectionString().PropertyValue("command timeout", ""))

        Assert.AreEqual(commandTimeout, commandTimeoutInConnString)
    End Sub

    <Test()> _
    Public Sub TestConnectionTimeoutValue()
        Dim connectionTimeout = 5


        Dim connectionTimeoutInConnString = CInt(GetConnectionString().PropertyValue("connection timeout", ""))

        Assert.AreEqual(connectionTimeout, connectionTimeoutInConnString)
    End Sub

    <Test()> _
    Public Sub TestProvideValue()
        ' The expected provider keeps its dotted numeric suffix, so the parser must return the
        ' whole text up to the semicolon.
        Dim provider = "SQLOLEDB.1"

        Dim providerInConnString = GetConnectionString().PropertyValue("provider", "")

        Assert.AreEqual(provider, providerInConnString)
    End Sub

    <Test()> _
    Public Sub TestIntegratedSecurityValue()
        Dim integratedSecurity = "SSPI"

        Dim integratedSecurityInConnString = GetConnectionString().PropertyValue("integrated security", "")

        Assert.AreEqual(integratedSecurity, integratedSecurityInConnString)
    End Sub

    <Test()> _
    Public Sub TestPersistSecurityInfoValue()
        Dim persistSecurityInfo = "False"

        Dim persistSecurityInfoInConnString = GetConnectionString().PropertyValue("persist security info", "")

        Assert.AreEqual(persistSecurityInfo, persistSecurityInfoInConnString)
    End Sub

    <Test()> _
    Public Sub TestInitialCatalogValue()
        Dim initialCatalog = "TempDb"

        Dim initialCatalogInConnString = GetConnectionString().PropertyValue("initial catalog", "")

        Assert.AreEqual(initialCatalog, initialCatalogInConnString)
    End Sub

    <Test()> _
    Public Sub TestDataSourceValue()
        ' The parentheses in (local) are expected back unchanged.
        Dim dataSource = "(local)"

        Dim dataSourceInConnString = GetConnectionString().PropertyValue("data source", "")

        Assert.AreEqual(dataSource, dataSourceInConnString)
    End Sub

    <Test()> _
    Public Sub TestPoolingValue()
        ' This literal is "Pooling=False" including its quotes. The test expects the quoted
        ' Extention Properties value to come back with its quotes and to keep the inner equals
        ' sign instead of splitting there.
        Dim extentionProperties = """Pooling=False"""

        Dim extentionPropertiesInConnString = GetConnectionString().PropertyValue("extention properties", "")

        Assert.AreEqual(extentionProperties, extentionPropertiesInConnString)
    End Sub
End Class
End Namespace
