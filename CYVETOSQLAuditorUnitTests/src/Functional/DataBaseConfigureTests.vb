Imports System.IO
Imports System.Windows.Forms
Imports NUnit.Framework
Imports CYVETO.Framework.Data.SqlServer
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.Framework.UnitTests

Namespace Functional
<TestFixture()> _
Public Class DataBaseConfigureTests

    ''' <summary>
    ''' Filled in by Setup and passed whole to DeployReconcileTester; it is a field so that Setup
    ''' and the test share it.
    ''' </summary>
    Private Config As New DBConfig
    Const STR_SSWSQLAuditorNorthwindTest As String = "SSWSQLAuditorNorthwind_Temp"

    <SetUp()> _
    Public Sub Setup()

        With Me.Config
            ' Cleared first, then set near the end of Setup to the sample database connection
            ' string from Configuration.
            .ConnectionBuilder.ConnectionString = String.Empty

            Console.WriteLine(Path.Combine(Application.StartupPath + "\..\", "DatabaseSQLScripts"))
            ' Scripts are taken from a DatabaseSQLScripts folder one level above the executable's
            ' startup folder. Upgrade scripts share that folder, and samples sit in its Samples
            ' subfolder.
            .CreateScriptsPath = Path.Combine(Application.StartupPath + "\..\", "DatabaseSQLScripts")
            .UpgradeScriptsPath = .CreateScriptsPath
            .SampleScriptsPath = Path.Combine(.CreateScriptsPath, "Samples")

            ' The new and the sample database use the same temporary name, with name enforcement
            ' off for both.
            .NewDatabaseName = STR_SSWSQLAuditorNorthwindTest

            .IsDatabaseNameEnforced = False

            .ShouldCreateSamples = True
            .IsNew = True
            .IsSampleDatabaseNameEnforced = False

            .SampleDatabaseName = STR_SSWSQLAuditorNorthwindTest
            .ConnectionBuilder.ConnectionString = Configuration.SampleDatabaseConnectionString
            .DatabaseNamePlaceholder = "[DatabaseName]"

            .ShouldCreateSamples = False

        End With

    End Sub

    <Test()> _
    Public Sub ConfigureTest()

        Dim erroMesage As String = String.Empty

        ' The test passes only when the returned message equals "Test succeeded"; any other
        ' message is shown as the failure text.
        erroMesage = New DataBaseConfigTester().DeployReconcileTester(Me.Config)
        Assert.AreEqual(erroMesage, "Test succeeded", erroMesage)
    End Sub

    <TearDown()> _
    Public Sub RestoreToDefault()
    End Sub

End Class
End Namespace
