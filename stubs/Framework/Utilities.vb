' Stand-ins for the maker's CYVETO.Framework.Utilities (not served by any registry): only the
' members the program calls, written from its callers.
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Text

Namespace CYVETO.Framework.Utilities

    ''' <summary>A map of names to texts that serialises to one text, "name=value" pairs split by ";".</summary>
    Public Class CommonStringDictionary

        Private ReadOnly m_values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Adds the name, or replaces the text it already holds.</summary>
        Public Sub Add(ByVal key As String, ByVal value As String)
            m_values(key) = value
        End Sub

        Public Function GetValue(ByVal key As String, ByVal defaultValue As String) As String
            Dim value As String = Nothing
            If m_values.TryGetValue(key, value) Then Return value
            Return defaultValue
        End Function

        Public Overrides Function ToString() As String
            Dim text As New StringBuilder()
            For Each pair As KeyValuePair(Of String, String) In m_values
                text.Append(pair.Key).Append("="c).Append(pair.Value).Append(";"c)
            Next
            Return text.ToString()
        End Function

    End Class

    Public NotInheritable Class TimeSpanFormatter

        ''' <summary>Hours, minutes and seconds, e.g. "0:01:05".</summary>
        Public Shared Function ToCYVETOTimeSpanFormat(ByVal span As TimeSpan) As String
            Return String.Format("{0}:{1:00}:{2:00}", Math.Floor(span.TotalHours), span.Minutes, span.Seconds)
        End Function

    End Class

    ''' <summary>Reversible encryption of short texts (Triple DES, Base64 text).</summary>
    Public NotInheritable Class EncryptManager

        Private Shared ReadOnly Key As Byte() = Encoding.ASCII.GetBytes("SQLAuditor.Settings.Key!")
        Private Shared ReadOnly IV As Byte() = Encoding.ASCII.GetBytes("Settings")

        Public Shared Function EncryptString(ByVal text As String) As String
            Using provider As New TripleDESCryptoServiceProvider()
                Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(provider.CreateEncryptor(Key, IV).TransformFinalBlock(plain, 0, plain.Length))
            End Using
        End Function

        Public Shared Function DescryptString(ByVal text As String) As String
            Using provider As New TripleDESCryptoServiceProvider()
                Dim cipher As Byte() = Convert.FromBase64String(text)
                Return Encoding.UTF8.GetString(provider.CreateDecryptor(Key, IV).TransformFinalBlock(cipher, 0, cipher.Length))
            End Using
        End Function

    End Class

End Namespace
