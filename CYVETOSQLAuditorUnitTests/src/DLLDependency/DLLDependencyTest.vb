Imports CYVETO.Framework.UnitTests
Imports NUnit.Framework
Imports System.Reflection

Namespace DLLDependency
<TestFixture()> _
 Public Class DLLDependencyTest

    <SetUp()> _
    Public Sub Setup()
    End Sub

    <Test()> _
         Public Sub TestReferencedAssembly()
        ' The tester checks the assemblies referenced by the assembly passed to Test. Each ignored
        ' entry is a full display name with version, culture and public key token, not just a
        ' simple name.
        Dim tester As New ReferencedAssemblyTester()
        ' These referenced assemblies are excluded from the check so that their presence does not
        ' fail the test.
        tester.IgnoreAssemblyNames.Add("CYVETO.Framework.ReportingServices.WindowsUI, Version=2.11.0.0, Culture=neutral, PublicKeyToken=null")
        tester.IgnoreAssemblyNames.Add("stdole, Version=7.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
        tester.IgnoreAssemblyNames.Add("Microsoft.ReportingServices.Interfaces, Version=8.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91")
        tester.IgnoreAssemblyNames.Add("Microsoft.Web.UI.WebControls, Version=1.0.1199.31179, Culture=neutral, PublicKeyToken=89845dcd8080cc91")
        tester.IgnoreAssemblyNames.Add("Microsoft.ReportingServices.Diagnostics, Version=8.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91")
        ' The checked assembly is this test assembly itself. A False result fails the test with
        ' the tester's ErrorMessage as the reason.
        If Not tester.Test(System.Reflection.Assembly.GetExecutingAssembly()) Then
            Assert.Fail(tester.ErrorMessage)
        End If

    End Sub

    Private Function IsFailedByUselessDLL(ByVal errorMessage As String) As Boolean

        Dim uselessDLLs As String() = New String() {"CYVETO.Framework.ReportingServices.WindowsUI"}
        Dim DLL As String

        For Each DLL In uselessDLLs
            If errorMessage.ToLower.IndexOf(DLL.ToLower) >= 0 Then
                Return True
            End If
        Next

        Return False
    End Function

End Class
End Namespace
