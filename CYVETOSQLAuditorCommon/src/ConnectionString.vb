' Parses a connection string into name=value properties, lets callers read or remove them, and
' writes the remaining ones back out. The constructor splits the text on semicolons that are
' outside quotes and passes each piece to AddProperty, which fills m_values for lookup and m_names
' for output order. The ConnectionString property walks m_names and reads each value from
' m_values, so the two must change together, as PropertyRemove makes them.
Imports System.Collections.Generic
Imports System.Text

''' <summary>
''' An OLE DB / ADO connection string as name=value properties. Names are looked up regardless of
''' case; a quoted value keeps its quotes and any ";" or "=" inside them.
''' </summary>
Public Class ConnectionString

    ''' <summary>
    ''' Names in the order and spelling they were first seen; a later duplicate keeps the first
    ''' slot, and through m_values its value replaces the earlier one.
    ''' </summary>
    Private ReadOnly m_names As New List(Of String)
    Private ReadOnly m_values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal text As String)
        Dim part As New StringBuilder()
        ' Chr(0) while outside quotes, otherwise the opening quote character; only that same
        ' character closes it, so a ' inside "..." is literal, and an unclosed quote pulls the
        ' rest of the text into one property.
        Dim quote As Char = Nothing
        For Each c As Char In If(text, String.Empty)
            If quote <> Nothing Then
                If c = quote Then quote = Nothing
            ElseIf c = """"c OrElse c = "'"c Then
                quote = c
            ElseIf c = ";"c Then
                AddProperty(part.ToString())
                part.Length = 0
                Continue For
            End If
            part.Append(c)
        Next
        AddProperty(part.ToString())
    End Sub

    Private Sub AddProperty(ByVal text As String)
        Dim equalAt As Integer = text.IndexOf("="c)
        ' Drops pieces with no '=' or with '=' first, so the empty piece after a trailing ';' adds
        ' nothing.
        If equalAt <= 0 Then Return
        Dim name As String = text.Substring(0, equalAt).Trim()
        If Not m_values.ContainsKey(name) Then m_names.Add(name)
        m_values(name) = text.Substring(equalAt + 1).Trim()
    End Sub

    Public Function PropertyValue(ByVal name As String, ByVal defaultValue As String) As String
        Dim value As String = Nothing
        If m_values.TryGetValue(name.Trim(), value) Then Return value
        Return defaultValue
    End Function

    Public Sub PropertyRemove(ByVal name As String)
        If m_values.Remove(name.Trim()) Then
            m_names.RemoveAll(Function(n) String.Equals(n, name.Trim(), StringComparison.OrdinalIgnoreCase))
        End If
    End Sub

    ''' <summary>The properties that remain, as "name=value;" text.</summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Dim text As New StringBuilder()
            For Each name As String In m_names
                ' Example: "A=1; B='x;y'" gives back "A=1;B='x;y';", trimmed and always ending in
                ' ';'; with no properties the result is empty.
                text.Append(name).Append("="c).Append(m_values(name)).Append(";"c)
            Next
            Return text.ToString()
        End Get
    End Property

End Class
