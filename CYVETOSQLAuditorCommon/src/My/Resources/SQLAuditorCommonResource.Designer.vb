Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Friend Class SQLAuditorCommonResource

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CYVETO.SQLAuditor.Common.SQLAuditorCommonResource", GetType(SQLAuditorCommonResource).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property CYVETOWebsiteURL() As String
            Get
                Return ResourceManager.GetString("CYVETOWebsiteURL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegexExpForReplaceStoreProcedureName() As String
            Get
                Return ResourceManager.GetString("RegexExpForReplaceStoreProcedureName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegexExpForReplaceTriggerName() As String
            Get
                Return ResourceManager.GetString("RegexExpForReplaceTriggerName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegexExpForReplaceViewName() As String
            Get
                Return ResourceManager.GetString("RegexExpForReplaceViewName", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
