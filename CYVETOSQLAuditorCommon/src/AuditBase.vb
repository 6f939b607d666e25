Option Compare Text

' --------------------------------
' CYVETO.SQLAuditor.Common.StringHelper
'
' CYVETO.SQLAuditor.Common.IntegerHelper
'
' --------------------------------
Imports System.Text

#Region "Helper Class Start"

Public Class StringHelper

    Public Shared Function Indexof(ByVal strArray As Array, _
                                   ByVal findString As String) As Integer
        Return Indexof(strArray, findString, False)
    End Function

    ''' <summary>
    ''' Returns the lowest index whose element's ToString matches findString, so duplicates
    ''' resolve to the first. An empty array or no match gives -1. Elements and findString need
    ''' to be non-null, since ToString and ToLower are called on them.
    ''' </summary>
    Public Shared Function Indexof(ByVal strArray As Array, _
                                   ByVal findString As String, _
                                   ByVal caseSensitive As Boolean) As Integer
        Dim i As Integer
        Dim result As Integer
        For i = 0 To strArray.Length - 1
            If caseSensitive Then
                ' String.Equals compares ordinally and is unaffected by Option Compare Text,
                ' so "Tb" and "tb" differ here.
                If String.Equals(strArray.GetValue(i).ToString, findString) Then
                    result = i
                    Return result
                End If
            Else
                ' Both sides are lowered, and Option Compare Text makes = case-insensitive as
                ' well, so "TB" matches "tb".
                If strArray.GetValue(i).ToString.ToLower = findString.ToLower Then
                    result = i
                    Return result
                End If
            End If
        Next
        result = -1
        Return result
    End Function

    ''' <summary>
    ''' Format the tooltip text so that when it displayed, it will be separated to several lines<br></br>
    ''' This method will break the existance word with return carriage
    ''' </summary>
    ''' <param name="lengthPerLine">the length for each line</param>
    Public Shared Function FormattingStringForToolTipText(ByVal text As String, ByVal lengthPerLine As Integer, ByVal isBreakWordForNewLine As Boolean) As String
        ' A maxCharacterNumber of 0 disables truncation, because the full overload only checks
        ' the limit when it is above 0.
        Return FormattingStringForToolTipText(text, lengthPerLine, isBreakWordForNewLine, False, 0)
    End Function

    ''' <summary>
    ''' Format the tooltip text so that when it displayed, it will be separated to several lines<br></br>
    ''' This method will break the existance word with return carriage
    ''' </summary>
    ''' <param name="lengthPerLine">the length for each line</param>
    Public Shared Function FormattingStringForToolTipText(ByVal text As String, ByVal lengthPerLine As Integer, ByVal isBreakWordForNewLine As Boolean, ByVal isReplaceExistReturnToWhiteSpace As Boolean) As String
        Return FormattingStringForToolTipText(text, lengthPerLine, isBreakWordForNewLine, isReplaceExistReturnToWhiteSpace, 0)
    End Function

    ''' <summary>
    ''' Format the tooltip text so that when it displayed, it will be separated to several lines<br></br>
    ''' This method will break the existance word with return carriage
    ''' </summary>
    ''' <param name="lengthPerLine">the length for each line</param>
    Public Shared Function FormattingStringForToolTipText(ByVal text As String, ByVal lengthPerLine As Integer, ByVal isBreakWordForNewLine As Boolean, ByVal isReplaceExistReturnToWhiteSpace As Boolean, ByVal maxCharacterNumber As Integer) As String

        ' Without this, an existing CRLF stays in the text and the line counters keep running
        ' across it.
        If isReplaceExistReturnToWhiteSpace Then
            text = text.Replace(Environment.NewLine, " ")
        End If

        ' thisLineLength counts the characters on the current output line and resets at each
        ' inserted break; lengthOfFormatString counts all kept characters for the
        ' maxCharacterNumber limit.
        Dim thisLineLength = 0

        Dim lengthOfFormatString = 0

        Dim maxCharaterTip As String = "..."

        Dim stringBuilder As New StringBuilder()

        If isBreakWordForNewLine Then

            ' With lengthPerLine 3, "abcdef" becomes "abcd-", a line break, then "ef": a break
            ' comes once a line holds lengthPerLine + 1 characters.
            For i As Integer = 0 To text.Length - 1

                stringBuilder.Append(text(i))
                thisLineLength += 1
                lengthOfFormatString += 1

                ' The limit is checked after appending, so one character past it is kept:
                ' "abcdef" with maxCharacterNumber 3 gives "abcd...".
                If maxCharacterNumber > 0 AndAlso lengthOfFormatString > maxCharacterNumber Then
                    stringBuilder.Append(maxCharaterTip)
                    Exit For
                End If

                ' Breaks only follow a letter, so spaces and digits lengthen the line until
                ' the next letter comes. If the last letter is past the limit, it leaves a
                ' trailing hyphen and break.
                If thisLineLength > lengthPerLine AndAlso Char.IsLetter(text(i)) Then
                    stringBuilder.Append("-")
                    stringBuilder.AppendLine()
                    thisLineLength = 0
                End If
            Next
        Else

            ' Splitting on single spaces means two adjacent spaces yield an empty item, which
            ' still adds one space to the output and to both counters.
            Dim json() As String = text.Split(New Char() {" "c})
            For Each item As String In json
                ' The whole word is tested before it is added, so truncation never cuts a word
                ' in half.
                If maxCharacterNumber > 0 AndAlso lengthOfFormatString + item.Length > maxCharacterNumber Then
                    stringBuilder.Append(maxCharaterTip)
                    Exit For
                End If

                ' With lengthPerLine 5, "aa bb cc" gives "aa bb ", then a break, then "cc ".
                ' The word bb fits because 3 + 2 is not above 5, while cc does not fit at 6 +
                ' 2. A first word longer than lengthPerLine gets a break before it.
                If thisLineLength + item.Length > lengthPerLine Then
                    stringBuilder.AppendLine()
                    thisLineLength = 0
                End If
                ' Every kept word is followed by a space, so output that is not truncated ends
                ' with one.
                stringBuilder.Append(item + " ")
                thisLineLength += item.Length + 1

                lengthOfFormatString += item.Length + 1

            Next
        End If

        Return stringBuilder.ToString()

    End Function

End Class

Public Class IntegerHelper
    ''' <summary>
    ''' Null, malformed or out-of-range text such as "3000000000" makes Int32.Parse throw, and
    ''' the catch turns every such case into default_value.
    ''' </summary>
    Public Shared Function Parse(ByVal str As String, ByVal default_value As Integer) As Integer
        Try
            Return Int32.Parse(str)
        Catch
            Return default_value
        End Try
    End Function

    Public Shared Function Parse(ByVal str As String) As Integer
        Return Parse(str, 0)
    End Function

    ''' <summary>
    ''' DBNull and Nothing give 0 here, as does any text that Int32.Parse rejects.
    ''' </summary>
    Public Shared Function Parse(ByVal str As Object) As Integer
        If str Is System.DBNull.Value OrElse str Is Nothing Then
            Return 0
        End If
        Return Parse(str.ToString(), 0)
    End Function

    Public Shared Function Parse(ByVal str As Object, ByVal default_value As Integer) As Integer
        Try
            If str Is System.DBNull.Value OrElse str Is Nothing Then
                Return default_value
            End If
            Return Parse(str.ToString(), default_value)
        Catch
            Return default_value
        End Try
    End Function

End Class

#End Region
