Imports System.Web.Services

Namespace RuleUsageLoggingWebService

    ''' <summary>
    ''' The proxy of the rule usage web service. Only what WebserviceFactory sets is used (Url,
    ''' Credentials, PreAuthenticate, Proxy, all from the base class); no web method is called.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     WebServiceBindingAttribute(Name:="RuleUsageLoggingServiceSoap", [Namespace]:="http://tempuri.org/")> _
    Partial Public Class RuleUsageLoggingService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

    ''' <summary>Result of GetRuleAnalysisDataSet.</summary>
    Partial Public Class RuleAnalysisDataSet
        Inherits System.Data.DataSet
    End Class

    ''' <summary>Result of GetRuleAnalysisDataSetWithContactID.</summary>
    Partial Public Class RuleAnalysis_V2_DataSet
        Inherits System.Data.DataSet
    End Class

    ''' <summary>Result of GetRuleAgreementStatDataSet.</summary>
    Partial Public Class RuleAgreementDataSet
        Inherits System.Data.DataSet
    End Class

    ''' <summary>Holds the RuleUsage table that the GetWhoVotedTable methods return.</summary>
    Partial Public Class RuleUsageDataSet
        Inherits System.Data.DataSet

        Partial Public Class RuleUsageDataTable
            Inherits System.Data.DataTable
        End Class
    End Class

End Namespace
