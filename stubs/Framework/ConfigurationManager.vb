' Stand-in for Microsoft's Configuration Management Application Block (not served by any
' registry): one process-wide store of named items, kept in an XML file so that a value written
' in one run reads back in the next. The file is named by the appSetting "ConfigurationStoreFile";
' without it, SQLAuditor\ConfigurationStore.xml under the user's local application data.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml

Namespace Microsoft.ApplicationBlocks.ConfigurationManagement

    Public NotInheritable Class ConfigurationManager

        Private Shared ReadOnly m_lock As New Object()
        Private Shared m_items As Dictionary(Of String, Object)

        ''' <summary>A missing key reads as Nothing; a write saves the whole store to its file.</summary>
        Public Shared Property Items(ByVal key As String) As Object
            Get
                SyncLock m_lock
                    Dim value As Object = Nothing
                    Store().TryGetValue(key, value)
                    Return value
                End SyncLock
            End Get
            Set(ByVal value As Object)
                SyncLock m_lock
                    Store()(key) = value
                    Save()
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Read once, at the first use of the store: Mono's System.Web, once a web service proxy is
        ''' built, answers later appSettings reads from its own (web) configuration.
        ''' </summary>
        Public Shared ReadOnly StoreFile As String = If(System.Configuration.ConfigurationManager.AppSettings("ConfigurationStoreFile"), _
            Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SQLAuditor"), "ConfigurationStore.xml"))

        Private Shared Function Store() As Dictionary(Of String, Object)
            If m_items Is Nothing Then
                m_items = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                If File.Exists(StoreFile) Then
                    Dim doc As New XmlDocument()
                    doc.Load(StoreFile)
                    For Each node As XmlElement In doc.DocumentElement.SelectNodes("item")
                        m_items(node.GetAttribute("key")) = node.GetAttribute("value")
                    Next
                End If
            End If
            Return m_items
        End Function

        Private Shared Sub Save()
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(StoreFile)))
            Dim doc As New XmlDocument()
            doc.AppendChild(doc.CreateElement("items"))
            For Each pair As KeyValuePair(Of String, Object) In m_items
                If pair.Value IsNot Nothing Then
                    Dim node As XmlElement = doc.CreateElement("item")
                    node.SetAttribute("key", pair.Key)
                    node.SetAttribute("value", pair.Value.ToString())
                    doc.DocumentElement.AppendChild(node)
                End If
            Next
            doc.Save(StoreFile)
        End Sub

    End Class

End Namespace
