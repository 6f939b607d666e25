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

        ''' <summary>
        ''' The licensee's name: none, as nothing is ever registered. No key can be entered, so there
        ''' is no dialog to show beside About, which its callers show themselves.
        ''' </summary>
        Public Function IsRegistered(Optional ByVal showAboutDialog As Boolean = False) As String
            Return String.Empty
        End Function

        ''' <summary>The status a licensee's name stands for: a trial without one.</summary>
        Public Function Decrypt(ByVal licensee As String, ByVal key As Byte()) As RegistrationStatus
            Return RegistrationStatus.Trial
        End Function

        ''' <summary>The product, its version and the licence state; to the standard output when no window of the program is open.</summary>
        Public Sub ShowAbout()
            Dim text As String = String.Format("{0} {1}{2}Unregistered (trial)", m_productName, m_version, Environment.NewLine)
            If System.Windows.Forms.Application.OpenForms.Count = 0 Then
                Console.WriteLine(text)
            Else
                System.Windows.Forms.MessageBox.Show(text, m_productName)
            End If
        End Sub

    End Class

End Namespace
