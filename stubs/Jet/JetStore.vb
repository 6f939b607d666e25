' Stand-in for the Microsoft Access (Jet) database engine, which Mono cannot reach. The "Data
' Source" of an Access connection string names the data file, kept as a SQLite file (through
' Mono.Data.Sqlite). A data file that does not exist yet is created from the SQL script of the
' same name with the extension ".sql", when that script lies beside it. Saved queries live in the
' file itself: select queries as views, the others as rows of the table MSysQueries (Name, SQLText).
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace JetStandIn

    Public NotInheritable Class JetStore

        Private Shared ReadOnly CreateLock As New Object()

        ''' <summary>The data file named by the connection string, with "\" read as "/".</summary>
        Public Shared Function DataFile(ByVal connectionString As String) As String
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            Dim file As Object = Nothing
            If Not builder.TryGetValue("Data Source", file) Then
                Throw New ArgumentException("The connection string names no Data Source: " & connectionString)
            End If
            Return CStr(file).Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        ''' <summary>Opens the data file, creating it from its script first if it is missing.</summary>
        Public Shared Function Open(ByVal connectionString As String) As SqliteConnection
            Dim file As String = DataFile(connectionString)
            SyncLock CreateLock
                If Not System.IO.File.Exists(file) Then
                    Dim script As String = Path.ChangeExtension(file, ".sql")
                    If Not System.IO.File.Exists(script) Then
                        Throw New FileNotFoundException("Could not find file '" & file & "'.", file)
                    End If
                    Dim temp As String = file & ".creating"
                    System.IO.File.Delete(temp)
                    Using created As New SqliteConnection("Data Source=" & temp)
                        created.Open()
                        Using command As New SqliteCommand(System.IO.File.ReadAllText(script), created)
                            command.ExecuteNonQuery()
                        End Using
                    End Using
                    System.IO.File.Move(temp, file)
                End If
            End SyncLock
            Dim connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Return connection
        End Function

        ''' <summary>
        ''' The SQLite text of a Jet command: a saved query's own text in place of its name (for a
        ''' procedure call, or SELECT * FROM a saved query kept in MSysQueries), "DELETE * FROM" as
        ''' "DELETE FROM", and each "?" or "@name" marker, bound by position, as @p1, @p2 ...
        ''' </summary>
        Public Shared Function Translate(ByVal connection As SqliteConnection, ByVal text As String, ByVal isProcedure As Boolean) As String
            Dim name As String = Nothing
            If isProcedure Then
                name = text.Trim().Trim("["c, "]"c)
            Else
                Dim whole As Match = Regex.Match(text, "^\s*SELECT\s+\*\s+FROM\s+\[?(\w+)\]?\s*;?\s*$", RegexOptions.IgnoreCase)
                If whole.Success Then name = whole.Groups(1).Value
            End If
            If name IsNot Nothing Then
                Dim saved As String = SavedQuery(connection, name)
                If saved IsNot Nothing Then
                    text = saved
                ElseIf isProcedure Then
                    text = "SELECT * FROM [" & name & "]"
                End If
            End If
            text = Regex.Replace(text, "\bDELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
            Return NumberMarkers(text)
        End Function

        Private Shared Function SavedQuery(ByVal connection As SqliteConnection, ByVal name As String) As String
            Using command As New SqliteCommand("SELECT SQLText FROM MSysQueries WHERE Name = @name", connection)
                command.Parameters.AddWithValue("@name", name)
                Try
                    Dim text As Object = command.ExecuteScalar()
                    If text Is Nothing OrElse text Is DBNull.Value Then Return Nothing
                    Return CStr(text)
                Catch ex As SqliteException
                    Return Nothing
                End Try
            End Using
        End Function

        ''' <summary>Numbers the markers that stand outside quotes and brackets.</summary>
        Private Shared Function NumberMarkers(ByVal text As String) As String
            Dim result As New StringBuilder()
            Dim count As Integer = 0
            Dim closing As Char = Nothing
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If closing <> Nothing Then
                    If c = closing Then closing = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    closing = c
                ElseIf c = "["c Then
                    closing = "]"c
                ElseIf c = "?"c OrElse (c = "@"c AndAlso i + 1 < text.Length AndAlso (Char.IsLetter(text(i + 1)) OrElse text(i + 1) = "_"c)) Then
                    If c = "@"c Then
                        Do
                            i += 1
                        Loop While i + 1 < text.Length AndAlso (Char.IsLetterOrDigit(text(i + 1)) OrElse text(i + 1) = "_"c)
                    End If
                    count += 1
                    result.Append("@p").Append(count)
                    i += 1
                    Continue While
                End If
                result.Append(c)
                i += 1
            End While
            Return result.ToString()
        End Function

        ''' <summary>Binds the values by position to the markers that Translate numbered.</summary>
        Public Shared Sub Bind(ByVal command As SqliteCommand, ByVal values As IList(Of Object))
            command.Parameters.Clear()
            Dim markers As Integer = 0
            For Each marker As Match In Regex.Matches(command.CommandText, "@p(\d+)\b")
                markers = Math.Max(markers, Integer.Parse(marker.Groups(1).Value))
            Next
            For i As Integer = 0 To Math.Min(values.Count, markers) - 1
                Dim value As Object = values(i)
                If value Is Nothing Then value = DBNull.Value
                If TypeOf value Is ULong Then value = CLng(value)
                command.Parameters.Add(New SqliteParameter("@p" & (i + 1).ToString(), value))
            Next
        End Sub

    End Class

End Namespace
