' Stand-in for the maker's licence component, CYVETO.Framework.Registration (not served by any
' registry). It never registers: every check answers "not registered", a trial.

Namespace CYVETO.Framework.Registration

    ''' <summary>
    ''' The answers of a licence check, in the order the program tests them (0 and 1 pass). A status
    ''' that no check has set reads as 0, a trial.
    ''' </summary>
    Public Enum RegistrationStatus
        Trial = 0
        Registered = 1
        TrialExpired = 2
        IncorrectlyInstalled = 3
    End Enum

    Public Enum enumRegisterType
        ENT
    End Enum

    Public Class Registration

        Private ReadOnly m_productName As String
        Private ReadOnly m_version As Version

        Public Sub New(ByVal registerType As enumRegisterType, ByVal trialUses As Integer, ByVal productName As String, ByVal version As Version, ByVal description As String, ByVal documentationUrl As String, ByVal productUrl As String)
            m_productName = productName
            m_version = version
        End Sub

        ''' <summary>The licensee's name: none, as nothing is ever registered.</summary>
        Public Function IsRegistered(Optional ByVal showAboutDialog As Boolean = False) As String
            If showAboutDialog Then ShowAbout()
            Return String.Empty
        End Function

        ''' <summary>The status a licensee's name stands for: a trial without one.</summary>
        Public Function Decrypt(ByVal licensee As String, ByVal key As Byte()) As RegistrationStatus
            Return RegistrationStatus.Trial
        End Function

        Public Sub ShowAbout()
            System.Windows.Forms.MessageBox.Show(String.Format("{0} {1}{2}Unregistered (trial)", m_productName, m_version, Environment.NewLine), m_productName)
        End Sub

    End Class

End Namespace
