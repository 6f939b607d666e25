' Checks that WebserviceFactory.CreateWebService gives a proxy with the configured service Url and
' PreAuthenticate on, whose credentials answer Negotiate for that Url but give Nothing for an
' unrelated host.
Imports System.Net
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business.DataAnalysis

Namespace DataAnalysis
<TestFixture()> _
Public Class WebserviceFactoryTests

    <Test()> _
    Public Sub ProxyCarriesTheUrlFromTheSettingAndItsCredentials()
        Dim url As String = "http://127.0.0.1:8089/UsageTracker/AnalysisService.asmx"
        Dim service = WebserviceFactory.CreateWebService()

        Assert.AreEqual(url, service.Url)
        Assert.IsTrue(service.PreAuthenticate)
        Dim credential As NetworkCredential = service.Credentials.GetCredential(New Uri(url), "Negotiate")
        Assert.IsNotNull(credential)
        Assert.IsNull(service.Credentials.GetCredential(New Uri("http://services.example:81/"), "Negotiate"))
    End Sub

End Class
End Namespace
