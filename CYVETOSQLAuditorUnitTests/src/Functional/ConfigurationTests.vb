Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Common

Namespace Functional
<TestFixture()> _
Public Class ConfigurationTests

    ''' <summary>
    ''' Both tests write to this same key, so each overwrites what the other stored; each asserts
    ''' only on the value it has just written.
    ''' </summary>
    Private testKeyName As String = "unittestkey"
    Private testKeyValue As String = "unittestvalue"
    Private testKeyDefaultValue As String = "unittestKeyDefaultValue"

    <SetUp()> _
    Public Sub Setup()

    End Sub

    <Test()> _
    Public Sub TestWriteReadValue()

        Configuration.Write(testKeyName, testKeyValue)

        ' Read returns an object, so it is converted with CStr before the comparison.
        Dim value = CStr(Configuration.Read(testKeyName))

        Assert.AreEqual(testKeyValue, value)
    End Sub

    <Test()> _
    Public Sub TestDefaultValue()
        Configuration.Write(testKeyName, testKeyDefaultValue)

        Dim value = CStr(Configuration.Read(testKeyName))

        Assert.AreEqual(testKeyDefaultValue, value)
    End Sub


End Class
End Namespace
