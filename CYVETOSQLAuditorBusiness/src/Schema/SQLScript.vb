Imports System.Text

Namespace Schema

    ''' <summary>
    ''' Builds a rule's T-SQL fix script: the header (title, action, warnings, USE [database]), the
    ''' statements, and the footer. A script that runs by itself wraps its statements in the
    ''' transaction that cstrSET_XACT_ABORT_ON opens and cstrSET_XACT_ABORT_OFF commits; a script
    ''' made for a wizard (New(False)) carries no transaction.
    ''' </summary>
    Public Class SQLScript

        Public Const FILLFACTOR_WARNING As String = "** Rebuilding an index with a new fill factor can take a long time on a large table."

        Private ReadOnly m_text As New StringBuilder()
        Private ReadOnly m_isTransactional As Boolean
        Private m_inTransaction As Boolean

        Public Sub New()
            Me.New(True)
        End Sub

        Public Sub New(ByVal isTransactional As Boolean)
            m_isTransactional = isTransactional
        End Sub

        Public Sub AppendHeader(ByVal title As String, ByVal actionDescription As String)
            AppendHeader(title, actionDescription, Nothing, True)
        End Sub

        ''' <summary>
        ''' The banner with the title (quotes doubled for the PRINT), the action description and
        ''' each warning line as comments, USE [database], and the transaction when asked for.
        ''' </summary>
        Public Sub AppendHeader(ByVal title As String, ByVal actionDescription As String, ByVal warnings As String(), ByVal withTransaction As Boolean)
            m_text.AppendFormat(cstrSCRIPT_HEADER, If(title, String.Empty).Replace("'", "''"), WorkingDatabaseSettings.DatabaseName)
            If Not String.IsNullOrEmpty(actionDescription) Then AppendComment(actionDescription)
            If warnings IsNot Nothing Then
                For Each warning As String In warnings
                    AppendComment(warning)
                Next
            End If
            If withTransaction AndAlso m_isTransactional Then
                m_text.Append(cstrSET_XACT_ABORT_ON)
                m_inTransaction = True
            End If
        End Sub

        ''' <summary>Commits the transaction the header opened, then ends the batch.</summary>
        Public Sub AppendFooter()
            If m_inTransaction Then
                m_text.Append(cstrSET_XACT_ABORT_OFF)
                m_inTransaction = False
            End If
            AppendLine("GO")
        End Sub

        ''' <summary>Opens the numbered transaction of one set of statements.</summary>
        Public Sub AppendNewTransactionHeader(ByVal setNumber As Integer)
            AppendComment(String.Format("Set {0}", setNumber))
            m_text.Append(cstrSET_XACT_ABORT_ON)
        End Sub

        Public Sub AppendTransactionFooter(ByVal setNumber As Integer)
            m_text.Append(cstrSET_XACT_ABORT_OFF)
            AppendLine("GO")
            AppendComment(String.Format("End of set {0}", setNumber))
            AppendNewLine()
        End Sub

        Public Sub Append(ByVal text As String)
            m_text.Append(text)
        End Sub

        Public Sub AppendLine(ByVal text As String)
            m_text.Append(text).Append(vbCrLf)
        End Sub

        ''' <summary>Each line of the text as a "--" comment.</summary>
        Public Sub AppendComment(ByVal text As String)
            For Each line As String In If(text, String.Empty).Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
                AppendLine("-- " & line)
            Next
        End Sub

        Public Sub AppendPrintStatement(ByVal text As String)
            AppendPrintStatement(text, 0)
        End Sub

        ''' <summary>A PRINT of the text, its quotes doubled, indented by the given number of tabs.</summary>
        Public Sub AppendPrintStatement(ByVal text As String, ByVal indent As Integer)
            AppendLine(New String(ControlChars.Tab, indent) & "PRINT '" & If(text, String.Empty).Replace("'", "''") & "'")
        End Sub

        Public Sub AppendNewLine()
            AppendNewLine(1)
        End Sub

        Public Sub AppendNewLine(ByVal count As Integer)
            For i As Integer = 1 To count
                m_text.Append(vbCrLf)
            Next
        End Sub

        Public Sub Remove(ByVal startIndex As Integer, ByVal length As Integer)
            m_text.Remove(startIndex, length)
        End Sub

        Public Function Length() As Integer
            Return m_text.Length
        End Function

        Public Overrides Function ToString() As String
            Return m_text.ToString()
        End Function

    End Class

End Namespace
