' Stand-in for the maker's usage logger, CYVETO.Framework.UsageLogging (not served by any
' registry). It delivers each table of usage rows as an XML file to a local folder, named by the
' appSetting "UsageLogFolder" (else SQLAuditor\UsageLog under the user's local application data),
' in place of the maker's server.
Imports System.Data
Imports System.IO
Imports System.Threading

Namespace CYVETO.Framework.UsageLogging

    Public Class LogCompletedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal file As String, ByVal [error] As Exception)
            Me.File = file
            Me.Error = [error]
        End Sub

        ''' <summary>The file the rows went to, or Nothing when delivery failed.</summary>
        Public ReadOnly Property File() As String
        Public ReadOnly Property [Error]() As Exception
    End Class

    Public Class Logger

        Private ReadOnly m_table As DataTable

        Public Event LogCompleted(ByVal sender As Object, ByVal e As LogCompletedEventArgs)

        Public Sub New(ByVal table As DataTable)
            m_table = table
        End Sub

        ''' <summary>Read once, as the store's file is (see ConfigurationManager.StoreFile).</summary>
        Public Shared ReadOnly Folder As String = If(System.Configuration.ConfigurationManager.AppSettings("UsageLogFolder"), _
            Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SQLAuditor"), "UsageLog"))

        ''' <summary>Delivers the rows on a worker thread (one the program waits for at its end), then raises LogCompleted.</summary>
        Public Sub LogAsync()
            Call New Thread(AddressOf Deliver).Start()
        End Sub

        Private Sub Deliver(ByVal state As Object)
            Dim file As String = Nothing
            Dim failure As Exception = Nothing
            Try
                Directory.CreateDirectory(Folder)
                file = Path.Combine(Folder, String.Format("{0}-{1:yyyyMMddHHmmssfff}-{2}.xml", m_table.TableName, DateTime.Now, Guid.NewGuid().ToString("N").Substring(0, 8)))
                m_table.WriteXml(file, XmlWriteMode.WriteSchema)
            Catch ex As Exception
                file = Nothing
                failure = ex
            End Try
            RaiseEvent LogCompleted(Me, New LogCompletedEventArgs(file, failure))
        End Sub

    End Class

End Namespace
