''' <summary>The program's message boxes, titled with the product name and version.</summary>
Public NotInheritable Class SqlAuditorMessageBox

    Private Shared ReadOnly Property Caption() As String
        Get
            Return Application.ProductName & " " & New Version(Application.ProductVersion).ToString(2)
        End Get
    End Property

    Public Shared Sub ShowStop(ByVal message As String)
        MessageBox.Show(message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Stop)
    End Sub

    Public Shared Sub ShowError(ByVal message As String)
        MessageBox.Show(message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>The message, with the exception's own message below it when showDetail is True.</summary>
    Public Shared Sub ShowErrorMsg(ByVal message As String, ByVal ex As Exception, ByVal showDetail As Boolean)
        If showDetail AndAlso ex IsNot Nothing Then message = message & Environment.NewLine & Environment.NewLine & ex.Message
        ShowError(message)
    End Sub

    Public Shared Function QuestionYesNo(ByVal message As String) As DialogResult
        Return MessageBox.Show(message, Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function

    Public Shared Function WaringYesNo(ByVal message As String) As DialogResult
        Return MessageBox.Show(message, Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
    End Function

End Class
