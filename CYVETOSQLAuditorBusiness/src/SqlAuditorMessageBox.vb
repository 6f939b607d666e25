''' <summary>
''' The program's message boxes, titled with the product name and version. With no window of the
''' program open (the console start, the tests) there is no one to click: the message goes to the
''' error stream, and a Yes/No question is answered Yes, to go on.
''' </summary>
Public NotInheritable Class SqlAuditorMessageBox

    Private Shared Function Show(ByVal message As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        If Application.OpenForms.Count = 0 Then
            Console.Error.WriteLine(message)
            Return If(buttons = MessageBoxButtons.YesNo, DialogResult.Yes, DialogResult.OK)
        End If
        Return MessageBox.Show(message, Application.ProductName & " " & New Version(Application.ProductVersion).ToString(2), buttons, icon)
    End Function

    Public Shared Sub ShowStop(ByVal message As String)
        Show(message, MessageBoxButtons.OK, MessageBoxIcon.Stop)
    End Sub

    Public Shared Sub ShowError(ByVal message As String)
        Show(message, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>The message, with the exception's own message below it when showDetail is True.</summary>
    Public Shared Sub ShowErrorMsg(ByVal message As String, ByVal ex As Exception, ByVal showDetail As Boolean)
        If showDetail AndAlso ex IsNot Nothing Then message = message & Environment.NewLine & Environment.NewLine & ex.Message
        ShowError(message)
    End Sub

    Public Shared Function QuestionYesNo(ByVal message As String) As DialogResult
        Return Show(message, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function

    Public Shared Function WaringYesNo(ByVal message As String) As DialogResult
        Return Show(message, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
    End Function

End Class
