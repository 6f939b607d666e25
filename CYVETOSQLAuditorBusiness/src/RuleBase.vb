Option Compare Text

''' <summary>
''' Base SSWSQLAuditor Business Service Rule, Implemented the IRuleinterface
''' </summary>
Public Class RuleBase
    Implements IRule

    ''' <summary>
    ''' Backing fields for the public properties; none is initialised, so string properties read
    ''' Nothing and numeric or Boolean ones read 0 or False until a setter runs, and no setter
    ''' validates its value.
    ''' </summary>
    Private m_RuleID As String
    ''' <summary>
    ''' Holds the value of the RuleTitle property; the field is spelled without the r, so a search
    ''' for RuleTitle will not find it.
    ''' </summary>
    Private m_RuleTile As String
    Private m_RuleDescription As String
    Private m_CategoryID As Integer
    Private m_CategoryName As String
    Private m_IsRefreshRequired As Boolean
    Private m_Selected As Boolean
    ''' <summary>
    ''' Only stored here; RulesEngine.ProcessRules decides whether to skip a rule in unit tests from
    ''' its own isUnitTest argument and the rule's script flags, not from this field.
    ''' </summary>
    Private m_IsUnitTest As Boolean
    ''' <summary>
    ''' Kept as plain text; nothing here checks that it is well formed, and an empty string or
    ''' Nothing is stored as given.
    ''' </summary>
    Private m_ReasonURL As String
    Private m_ScriptActionDescription As String
    Private m_ScriptHasBeenRun As Boolean
    ''' <summary>
    ''' Category number, stored as given with no range check, so any Integer is accepted.
    ''' </summary>
    Public Overridable Property CategoryID() As Integer
        Get
            Return m_CategoryID
        End Get
        Set(ByVal Value As Integer)
            m_CategoryID = Value
        End Set
    End Property

    Public Overridable Property CategoryName() As String
        Get
            Return m_CategoryName
        End Get
        Set(ByVal Value As String)
            m_CategoryName = Value
        End Set
    End Property

    Public Overridable Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal Value As Boolean)
            m_Selected = Value
        End Set
    End Property

    Public Overridable Property IsUnitTest() As Boolean
        Get
            Return m_IsUnitTest
        End Get
        Set(ByVal Value As Boolean)
            m_IsUnitTest = Value
        End Set
    End Property

    Public Overridable Property ReasonURL() As String
        Get
            Return m_ReasonURL
        End Get
        Set(ByVal Value As String)
            m_ReasonURL = Value
        End Set
    End Property

    ' Get set methods for property RuleID added
    Public Overridable Property RuleID() As String Implements IRule.RuleID
        Get
            Return m_RuleID
        End Get
        Set(ByVal Value As String)
            m_RuleID = Value
        End Set
    End Property

    ' Get set methods for property RuleTitle added
    Public Overridable Property RuleTitle() As String
        Get
            ' Getter and setter both go through m_RuleTile, the only storage for the title.
            Return m_RuleTile
        End Get
        Set(ByVal Value As String)
            m_RuleTile = Value
        End Set
    End Property

    ''' <summary>
    ''' Text describing the script action, stored unchanged; no other member of this class reads it.
    ''' </summary>
    Public Overridable Property ScriptActionDescription() As String
        Get
            Return m_ScriptActionDescription
        End Get
        Set(ByVal Value As String)
            m_ScriptActionDescription = Value
        End Set
    End Property

    ' Get set methods for property RuleDescription added
    Public Overridable Property RuleDescription() As String
        Get
            Return m_RuleDescription
        End Get
        Set(ByVal Value As String)
            m_RuleDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to empty
    ''' </summary>
    Overridable Function ReportGenerate() As CYVETO.SQLAuditor.Common.ReportGenerateResult Implements IRule.ReportGenerate

    End Function

    ''' <summary>
    ''' Set to empty
    ''' </summary>
    Overridable Function ScriptGenerate() As String Implements IRule.ScriptGenerate

    End Function

    ''' <summary>
    ''' Set to empty
    ''' </summary>
    Overridable Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean

    End Function

    ''' <summary>
    ''' Set to empty
    ''' </summary>
    Overridable Function IsRefreshRequired() As Boolean Implements IRule.IsRefreshRequired

    End Function

    ''' <summary>
    ''' Set to empty
    ''' </summary>
    Overridable Sub ScriptHasBeenRun() Implements IRule.ScriptHasBeenRun

    End Sub

End Class
