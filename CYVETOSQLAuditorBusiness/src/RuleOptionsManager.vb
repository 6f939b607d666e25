Option Compare Text

''' <summary>
''' Reads and writes per-rule option values through Common.Configuration, building each
''' configuration key from enum member names so callers never pass key strings.
''' </summary>
Public Class RuleOptionsManager

    ''' <summary>
    ''' Get rule option string value
    ''' </summary>
    ''' <param name="enumKeyName">Enum Name of main key (Should be RuleCode)</param>
    ''' <param name="enumKeyName_SUB">Enum Name of sub-key</param>
    ''' <returns>string</returns>
    ''' <remarks>This method will ALWAYS return string.Empty if value cannot be read from config. E.G. if the key doesn't exist. </remarks>
    Public Shared Function GetRuleOptionString(ByVal enumKeyName As System.Enum, ByVal enumKeyName_SUB As System.Enum) As String
        ' Delegates to the three-argument overload with String.Empty as the fallback, so a
        ' missing key yields an empty string.
        Return GetRuleOptionString(enumKeyName, enumKeyName_SUB, String.Empty)
    End Function

    Public Shared Function GetRuleOptionString(ByVal enumKeyName As System.Enum, ByVal enumKeyName_SUB As System.Enum, ByVal defaultValue As String) As String
        Dim str As String

        ' The key is the main and sub enum names joined by an underscore; CStr turns the
        ' returned Object into text and surrounding spaces are trimmed, so ' abc ' reads as
        ' 'abc'.
        str = CStr(Common.Configuration.GetConfigurationValue(RuleOptionsManager.GetKeyName(enumKeyName, enumKeyName_SUB), defaultValue))
        Return str.Trim()
    End Function

    ''' <summary>
    ''' Get rule option string value
    ''' </summary>
    ''' <param name="enumKeyName">Enum Name of the Key</param>
    ''' <returns>string</returns>
    ''' <remarks>This method will ALWAYS return string.Empty if value cannot be read from config. E.G. if the key doesn't exist. </remarks>
    Public Shared Function GetRuleOptionString(ByVal enumKeyName As System.Enum) As String
        Return GetRuleOptionString(enumKeyName, String.Empty)
    End Function

    Public Shared Function GetRuleOptionString(ByVal enumKeyName As System.Enum, ByVal defaultString As String) As String
        Dim str As String = CType(Common.Configuration.GetConfigurationValue(RuleOptionsManager.GetKeyName(enumKeyName), defaultString), String)
        Return str.Trim()
    End Function

    Public Shared Function GetRuleOptionInteger(ByVal enumKeyName As System.Enum) As Integer
        ' The fallback is 0; CType on the returned Object uses Visual Basic conversion, so
        ' stored text '12' gives 12 while non-numeric text raises InvalidCastException.
        Dim i As Integer = CType(Common.Configuration.GetConfigurationValue(RuleOptionsManager.GetKeyName(enumKeyName), 0), Integer)
        Return i
    End Function

    Public Shared Function GetRuleOptionInteger(ByVal enumKeyName As System.Enum, ByVal enumKeyName_SUB As System.Enum) As Integer
        Dim i As Integer = CType(Common.Configuration.GetConfigurationValue(RuleOptionsManager.GetKeyName(enumKeyName, enumKeyName_SUB), 0), Integer)
        Return i
    End Function

    Public Shared Function GetRuleOptionBoolean(ByVal enumKeyName As System.Enum, ByVal enumKeyName_SUB As System.Enum, ByVal defaultValue As Boolean) As Boolean
        ' CType on the returned Object accepts a Boolean or text such as 'True'; text that is
        ' neither a Boolean word nor a number raises InvalidCastException.
        Dim b As Boolean = CType(Common.Configuration.GetConfigurationValue(RuleOptionsManager.GetKeyName(enumKeyName, enumKeyName_SUB), defaultValue), Boolean)
        Return b
    End Function

    Public Shared Function GetRuleOptionBoolean(ByVal enumKeyName As System.Enum, ByVal defaultValue As Boolean) As Boolean
        Dim b As Boolean = CType(Common.Configuration.GetConfigurationValue(RuleOptionsManager.GetKeyName(enumKeyName), defaultValue), Boolean)
        Return b
    End Function
    ''' <summary>
    ''' Uses the rule ID alone as the key, the same key the single-enum getters build, so a
    ''' value saved here for a rule is read back by GetRuleOptionString with that rule ID.
    ''' </summary>
    Public Shared Function SetRuleOptionValue(ByVal enumRuleId As Common.ERuleID, ByVal value As Object) As Boolean
        ' Any exception from the configuration write is swallowed and reported only as a False
        ' result, so callers must check the return value to know the save happened.
        Try
            Common.Configuration.SetConfigurationValue(GetKeyName(enumRuleId), value)
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Shared Function SetRuleOptionValue(ByVal enumKeyName As System.Enum, ByVal enumKeyName_SUB As System.Enum, ByVal value As Object) As Boolean
        Try
            ' Writes under the composite Main_Sub key, matching the two-enum getters.
            Common.Configuration.SetConfigurationValue(GetKeyName(enumKeyName, enumKeyName_SUB), value)
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Shared Function GetKeyName(ByVal enumKeyName As System.Enum) As String
        ' Enum.ToString gives the member name, or digits when the value matches no member, so
        ' renaming an enum member changes the key and strands values already stored.
        Return enumKeyName.ToString
    End Function

    Private Shared Function GetKeyName(ByVal enumKeyName As System.Enum, ByVal enumKeyName_SUB As System.Enum) As String
        ' Example: main member RuleA and sub member MaxRows give the key RuleA_MaxRows.
        Return CStr(String.Format("{0}_{1}", enumKeyName.ToString, enumKeyName_SUB.ToString))
    End Function
End Class
