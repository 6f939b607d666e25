''' <summary>
''' Each CreateWebService call builds a new proxy, so callers share no connection or credential
''' state.
''' </summary>
Public Class WebserviceFactory
	Private Shared WEB_SERVICE_URL As String = If(System.Configuration.ConfigurationManager.AppSettings("RuleUsageLoggingServiceUrl"), "http://services.example:81/UsageTracker/AnalysisService.asmx")
	Private Shared WEB_SERVICE_USER As String = "svc-usage-reporter"
	Private Shared WEB_SERVICE_USER_PASSWORD As String = "<PASSWORD>"
	Private Shared WEB_SERVICE_USER_DOMAIN As String = "CORPDOMAIN"

	Public Shared Function CreateWebService() As Business.DataAnalysis.RuleUsageLoggingWebService.RuleUsageLoggingService

		Dim service As New Business.DataAnalysis.RuleUsageLoggingWebService.RuleUsageLoggingService
		' After the first successful authentication, the credentials go out with later
		' requests without waiting for a 401 challenge.
		service.PreAuthenticate = True

		service.Url = WEB_SERVICE_URL
		Dim myCred As New Net.CredentialCache()
		' Keyed by service.Url and the Negotiate scheme, so Url must be set first; pointing
		' Url elsewhere later would leave no matching credential.
		myCred.Add(New System.Uri(service.Url), "Negotiate", New Net.NetworkCredential(WEB_SERVICE_USER, WEB_SERVICE_USER_PASSWORD, WEB_SERVICE_USER_DOMAIN))

		service.Credentials = myCred

		service.Proxy = Net.WebProxy.GetDefaultProxy()

		Return service
	End Function
End Class
