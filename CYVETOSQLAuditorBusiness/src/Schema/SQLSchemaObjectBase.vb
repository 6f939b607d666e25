Option Compare Text

Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports System.Text.RegularExpressions



Namespace Schema
''' <summary>
''' Base for schema objects that load their details lazily over OLE DB. It also holds the helpers
''' that strip comments from object scripts, read names out of them and rewrite those names.
''' </summary>
Public Class SQLSchemaObjectBase

#Region " Attributes "

  ''' <summary>
  ''' Connection string used by every OLE DB call in GetSchemaDataReader and GetSchemaDataTable;
  ''' subclasses set it before any guarded property is read.
  ''' </summary>
  Protected mstrSchemaSourceConnectionString As String
  Protected mstrSchemaSourceSQL As String

  ''' <summary>
  ''' Set by a subclass's LoadSchema. While it is False, every guarded property read calls
  ''' LoadSchema again.
  ''' </summary>
  Protected mbolIsSchemaLoaded As Boolean = False
  Protected mbolIsSchemaCurrent As Boolean = False

#End Region

#Region " Properties "

  ''' <summary>
  ''' Reading runs the lazy load first and setting does not, so a value assigned before the first
  ''' read can be replaced when a subclass's LoadSchema sets the flag.
  ''' </summary>
  Public Overridable Property IsSchemaCurrent() As Boolean
    Get
      CheckSchemaLoaded()
      Return mbolIsSchemaCurrent
    End Get
    Set(ByVal Value As Boolean)
      mbolIsSchemaCurrent = Value
    End Set
  End Property

#End Region

#Region " Methods "

  ''' <summary>
  ''' Returns True only when the schema was already loaded. Otherwise it calls LoadSchema and
  ''' returns False even after a successful load, so callers use it for its side effect.
  ''' </summary>
  Protected Function CheckSchemaLoaded() As Boolean
    If Me Is Nothing Then
      LoadSchema()
      Return False
    ElseIf mbolIsSchemaLoaded = False Then
      LoadSchema()
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Does nothing and leaves mbolIsSchemaLoaded False. Overrides must set that flag, or every
  ''' guarded read loads again.
  ''' </summary>
  Protected Overridable Function LoadSchema() As Boolean
    'Nothing more to do
  End Function

  Protected Function GetSchemaDataReader(ByVal pstrSchemaSelectSQL As String) As OleDb.OleDbDataReader
    Dim objOledbReader As OleDb.OleDbDataReader
    Dim objOleDbConnection As New OleDb.OleDbConnection(mstrSchemaSourceConnectionString)
    Dim objOleDbCommand As New OleDb.OleDbCommand(pstrSchemaSelectSQL, objOleDbConnection)

    Try
      objOleDbConnection.Open()
      ' CloseConnection ties the connection's lifetime to the reader, so the caller must close the
      ' returned reader to release the connection.
      objOledbReader = objOleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
    Catch ex As OleDb.OleDbException
      ' An OLE DB failure is published through the Exception Management block and not rethrown.
      ExceptionManager.Publish(ex)
    Finally
      If objOledbReader Is Nothing Then
        objOleDbConnection.Close()
      End If
    End Try
    Return objOledbReader
  End Function


  ''' <summary>
  ''' Fills a DataTable named by the second argument. The connection is opened and closed here, so
  ''' the table comes back disconnected.
  ''' </summary>
  Protected Function GetSchemaDataTable(ByVal pstrSchemaSelectSQL As String, ByVal pstrTableNameInDataTable As String) As DataTable
    Dim objOleDbConnection As New OleDb.OleDbConnection(mstrSchemaSourceConnectionString)
    Dim objOleDbDataAdapter As New OleDb.OleDbDataAdapter(pstrSchemaSelectSQL, objOleDbConnection)
    Dim objDatatable As New DataTable(pstrTableNameInDataTable)

    Try
      objOleDbConnection.Open()
      objOleDbDataAdapter.Fill(objDatatable)
    Finally
      ' Closing in Finally releases the connection even when Fill throws; the exception still
      ' reaches the caller.
      objOleDbConnection.Close()
    End Try
    Return objDatatable
  End Function


  ''' <summary>
  ''' Removes any of the SQL Comments from a Script ... (ie,SQL Comments, Single-Line Remarks)
  ''' </summary>
  ''' <param name="strScript">The script to remove the comments from</param>
  ''' <returns>The script without any comments</returns>
  ''' <remarks>
  ''' Comments are either in the form of /* .. */    - SQL
  ''' or, --
  ''' </remarks>
  Protected Function RemoveCommentsFromScript(ByVal strScript As String) As String

    ' Walks the script two characters at a time, looking for comment delimiters. The two flags
    ' stop a block opener inside a line comment, or a line opener inside a block comment, from
    ' counting. Block comments do not nest, so the first closer ends them. Quoted text gets no
    ' special handling, so a delimiter inside a string literal also starts a comment.
    Dim strNewScript As String = String.Empty
    Dim bBlockComment As Boolean = False
    Dim bSingleComment As Boolean = False
    Dim sCurrentEnd As Char
    Dim sNextEnd As Char
    Dim charArray() As Char

    Dim i As Integer = 0
    charArray = strScript.ToCharArray
    While i < charArray.Length
      sCurrentEnd = charArray(i)
      sNextEnd = If(i + 1 < charArray.Length, charArray(i + 1), ChrW(0))

      ' --------------------------------------
      ' Check if we are in a comment
      ' ---------------------------------------
      If sCurrentEnd = "/" And sNextEnd = "*" And Not bSingleComment Then
        bBlockComment = True ' Turn On Block Comment
        i += 2

      ElseIf sCurrentEnd = "*" And sNextEnd = "/" And bBlockComment Then
        bBlockComment = False ' Turn Off Block Comment
        i += 2

      ElseIf sCurrentEnd = "-" And sNextEnd = "-" And Not bBlockComment Then
        bSingleComment = True
        i += 2

      ElseIf sCurrentEnd = vbCr And sNextEnd = vbLf And bSingleComment Then
        ' A line comment ends only at a CR LF pair, and that pair is consumed rather than copied.
        ' A bare LF leaves the comment open.
        bSingleComment = False
        i += 2

      Else
        If Not bBlockComment And Not bSingleComment Then
          strNewScript += charArray(i)
          i += 1
        Else
          i += 1
        End If

      End If
    End While

    Return strNewScript
  End Function

  ''' <summary>
  ''' Finds the name declared by a CREATE script of the given object type, after comments are
  ''' removed.
  ''' </summary>
  Public Function GetNameFromSQLScript(ByVal strScript As String, ByVal objectType As DatabaseObjectType, ByVal strOwner As String) As String
    ' Let's strip out the comments first (-- or /**/)
    strScript = RemoveCommentsFromScript(strScript)

    ' Remove any import character
    strScript = strScript.Replace("(", Environment.NewLine)
    ' Turning "(" and "@" into line breaks cuts a parameter list or variable off the name, so the
    ' captured name cannot run into it.
    strScript = strScript.Replace("@", Environment.NewLine)

    ' Track down the white spaces
    Dim strProcName As String = "procname"
    Dim strOwnerName As String = "owner"
    Dim regexDef As String = String.Empty

    Dim strRegexExtensionText As String = String.Empty
    ' Picks the type-specific fragment for the resource pattern. Any other object type leaves the
    ' fragment empty.
    If objectType = DatabaseObjectType.Proc Then
      strRegexExtensionText = My.Resources.SQLAuditorBusinessResource.RegexStoredProcedureType
    ElseIf objectType = DatabaseObjectType.Trigger Then
      strRegexExtensionText = My.Resources.SQLAuditorBusinessResource.RegexTriggerType
    ElseIf objectType = DatabaseObjectType.View Then
      strRegexExtensionText = My.Resources.SQLAuditorBusinessResource.RegexViewType
    End If

    ' The resource pattern is a format string that takes the fragment as its first argument.
    regexDef = String.Format(My.Resources.SQLAuditorBusinessResource.RegexGetNameFromSQLScript, strRegexExtensionText)
    Dim regcheck As New Regex(regexDef)
    Dim matchColl As MatchCollection = regcheck.Matches(strScript)

    ' convert back to normal
    Dim findName As String = String.Empty
    Dim TrimCharArray() As Char = {vbLf, vbCr}

    ' Every match is visited and each one overwrites findName, so the last declaration in the
    ' script wins. Within one match, the lowest-numbered Name group that succeeded is taken.
    For Each matm As Match In matchColl
      If matm.Groups("Name1").Success Then
        findName = matm.Groups("Name1").Value
      ElseIf matm.Groups("Name2").Success Then
        findName = matm.Groups("Name2").Value
      ElseIf matm.Groups("Name3").Success Then
        findName = matm.Groups("Name3").Value
      ElseIf matm.Groups("Name4").Success Then
        findName = matm.Groups("Name4").Value
      ElseIf matm.Groups("Name5").Success Then
        findName = matm.Groups("Name5").Value
      ElseIf matm.Groups("Name6").Success Then
        findName = matm.Groups("Name6").Value
      End If
    Next

    ' trim off any weird characters

    findName = findName.Trim(TrimCharArray)

    ' Only CR and LF are trimmed from the ends. With no match the result is an empty string.
    Return findName
  End Function


  ''' <summary>
  ''' The base class produces no script; subclasses override it.
  ''' </summary>
  Public Overridable Function Script(ByVal scriptType As SQLScriptType) As String
    Return String.Empty
  End Function


  ''' <summary>
  ''' Clearing both flags makes the next guarded property read call LoadSchema again.
  ''' </summary>
  Public Overridable Function ResetSchema() As Boolean
    mbolIsSchemaLoaded = False
    mbolIsSchemaCurrent = False
    Return True
  End Function

  Private Function ReplaceSPName(ByVal fullScript As String, ByVal newName As String) As String
    Dim strProcName As String = "procname"
    Dim strOwnerName As String = "owner"
    Dim strBracket As String = "bracket"
    Dim regexStr As String = "\bCREATE\s+PROC(?:EDURE)?\s+(?:(?:\[|"")?(?<owner>[^""\]\r\n]+)(?:""|\])?\.)?(?:(?:\[|"")?(?<procname>[^""\]\r\n]+)(?:""|\])?)"
    Dim regexObj As New Regex(regexStr, RegexOptions.IgnoreCase)
    Dim matchResults As Match
    Dim matchColl As MatchCollection = regexObj.Matches(fullScript)
    Dim strBuilder As String
    Dim begin As Integer

    For Each matchResults In matchColl
      Dim checkBracket As Integer = 0
      If matchResults.Groups(strProcName).Success Then
        If Not matchResults.Groups(strBracket).Success _
            AndAlso matchResults.Groups(strProcName).Value.ToLower.TrimEnd.EndsWith(" as") Then
          checkBracket = 3
        End If
        strBuilder = strBuilder & fullScript.Substring(begin, matchResults.Groups(strProcName).Index - begin) & newName
        begin = matchResults.Groups(strProcName).Index + matchResults.Groups(strProcName).Length - checkBracket
      End If
    Next

    If begin < fullScript.Length Then
      strBuilder = strBuilder & fullScript.Substring(begin)
    End If

    Return strBuilder
  End Function


  ''' <summary>
  ''' Renames without changing the owner, because an empty owner skips the owner pass.
  ''' </summary>
  Public Function ReplaceObjectName(ByVal objectType As DatabaseObjectType, ByVal fullScript As String, ByVal oldName As String, ByVal newName As String) As String
    Return ReplaceObjectName(objectType, fullScript, oldName, newName, String.Empty)
  End Function


  ''' <summary>
  ''' Rewrites every CREATE declaration of the given type in fullScript to use newName, and
  ''' optionally newOwner, copying all other text unchanged.
  ''' </summary>
  Public Function ReplaceObjectName(ByVal objectType As DatabaseObjectType, ByVal fullScript As String, ByVal oldName As String, ByVal newName As String, ByVal newOwner As String) As String
    Dim strProcName As String = "procname"
    Dim strOwnerName As String = "owner"
    Dim regexStr As String

    ' Any type other than Proc or Trigger uses the VIEW pattern. The trigger pattern has no owner
    ' group, so owner replacement leaves trigger scripts unchanged.
    If objectType = DatabaseObjectType.Proc Then
      regexStr = "\bCREATE\s+PROC(?:EDURE)?\s+(?:(?:\[(?<owner>[^\]\r\n]+)\]|""(?<owner>[^""\r\n]+)""|(?<owner>[^""\]\s.]+))\.)?(?:(?:\[|"")?(?<procname>[^""\]\s\r\n]+)(?:""|\])?)(?:\s+|\n+|\r+)?"
    ElseIf objectType = DatabaseObjectType.Trigger Then
      regexStr = "\bCREATE\s+TRIGGER\s+(?:(?:\[|"")?(?:""|\])?\.)?(?:(?:\[|"")?(?<procname>[^""\]\s\r\n]+)(?:""|\])?)(?:\s+|\n+|\r+)"
    Else       'objectType = DatabaseObjectType.View
      regexStr = "\bCREATE\s+VIEW\s+(?:(?:\[(?<owner>[^\]\r\n]+)\]|""(?<owner>[^""\r\n]+)""|(?<owner>[^""\]\s.]+))\.)?(?:(?:\[|"")?(?<procname>[^""\]\s\r\n]+)(?:""|\])?)(?:\s+|\n+|\r+)"
    End If
    Dim regexObj As New Regex(regexStr, RegexOptions.IgnoreCase)

    Dim matchResults As Match
    Dim matchColl As MatchCollection = regexObj.Matches(fullScript)

    ' replace the name
    newName = newName.Trim
    ' strBuilder collects the text from begin up to each name, followed by newName; begin starts
    ' at 0. Example: in "CREATE PROC dbo.GetX AS" the name is at index 16, so "CREATE PROC dbo."
    ' plus "GetY" is kept, begin moves to 20, and " AS" is appended after the loop.
    Dim strBuilder As String = String.Empty
    Dim begin As Integer
    For Each matchResults In matchColl
      If matchResults.Groups(strProcName).Success Then
        Dim v As Integer = matchResults.Groups(strProcName).Index
        strBuilder = strBuilder & fullScript.Substring(begin, matchResults.Groups(strProcName).Index - begin) & newName
        ' The name group stops at whitespace, so an old name containing a space matches only its
        ' first word. Skipping oldName.Length instead covers the whole name: for "my proc" it
        ' skips 7 characters where the group matched 2.
        If oldName.IndexOf(" ") > 0 Then
          begin = matchResults.Groups(strProcName).Index + oldName.Length
        Else
          begin = matchResults.Groups(strProcName).Index + matchResults.Groups(strProcName).Length
        End If
      End If
    Next

    ' Copies the tail after the last name. With no match, the whole script is copied unchanged.
    If begin < fullScript.Length Then
      strBuilder = strBuilder & fullScript.Substring(begin)
    End If

    ' The owner pass runs the pattern again on the renamed text, so the owner group indexes refer
    ' to that text and not to the original.
    If newOwner <> String.Empty Then
      fullScript = strBuilder
      Dim regexObj1 As New Regex(regexStr, RegexOptions.IgnoreCase)
      Dim matchColl1 As MatchCollection = regexObj.Matches(fullScript)
      begin = 0
      strBuilder = String.Empty
      For Each matchResults In matchColl1
        If matchResults.Groups(strOwnerName).Success Then
          Dim v As Integer = matchResults.Groups(strOwnerName).Index
          strBuilder = strBuilder & fullScript.Substring(begin, matchResults.Groups(strOwnerName).Index - begin) & newOwner
          begin = matchResults.Groups(strOwnerName).Index + matchResults.Groups(strOwnerName).Length
        End If
      Next


      If begin < fullScript.Length Then
        strBuilder = strBuilder & fullScript.Substring(begin)
      End If
    End If

    Return strBuilder
  End Function

  ''' <summary>
  ''' Passing the full length as the count returns everything from start to the end.
  ''' </summary>
  Protected Function Mid(ByVal str As String, ByVal start As Integer) As String
    Return Mid(str, start, str.Length)
  End Function


  ''' <summary>
  ''' Wraps Strings.Mid: a start below 1 is moved to 1, and a length below 1 gives an empty string.
  ''' </summary>
  Protected Function Mid(ByVal str As String, ByVal start As Integer, ByVal len As Integer) As String
    If start < 1 Then
      start = 1
    End If ' Else Keep start As is

    If len < 1 Then
      Return String.Empty
    End If

    Return Strings.Mid(str, start, len)
  End Function


  ''' <summary>
  ''' A length below 1 gives an empty string, and a length longer than the string returns the string
  ''' whole.
  ''' </summary>
  Protected Function Left(ByVal str As String, ByVal len As Integer) As String
    If len < 1 Then
      Return String.Empty
    End If

    If str.Length < len Then
      Return str
    End If

    Return Strings.Left(str, len)
  End Function

  ''' <summary>
  ''' Repeats until no double space remains: "a    b" becomes "a  b", then "a b".
  ''' </summary>
  Protected Function RemoveDuplicateWhiteSpace(ByVal str As String) As String
    While Not str.IndexOf("  ") < 0
      str = str.Replace("  ", " ")
    End While
    Return str
  End Function

  ''' <summary>
  ''' Each Environment.NewLine becomes one space, so "a" CR LF "b" gives "a b". A lone CR or LF is
  ''' left as it is.
  ''' </summary>
  Protected Function ReplaceReturnLineWithWhiteSpace(ByVal str As String) As String
    While Not str.IndexOf(Environment.NewLine) < 0
      str = str.Replace(Environment.NewLine, " ")
    End While
    Return str
  End Function

#End Region

End Class
End Namespace
