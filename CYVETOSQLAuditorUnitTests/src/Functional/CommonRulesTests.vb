' Tests the shared Configuration settings: fallbacks for unusable stored values, how the database
' choice picks CurrentConnectionString, the date bounds each validation choice selects,
' ResetDefault, and per-database schema refresh times. TestStore.Restore runs after every test so
' that settings changed here do not leak into other tests.
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Common

Namespace Functional
<TestFixture()> _
Public Class CommonRulesTests

    <TearDown()> _
    Public Sub RestoreTheProgramSettings()
        TestStore.Restore()
    End Sub

    <Test()> _
    Public Sub GettersFallBackWhenNothingUsableIsStored()
        ' "abc" is not a number, so the getter falls back to the default; an empty server or
        ' database name falls back the same way.
        Configuration.Write(EConfigurationFields.ConnectionTimeout.ToString(), "abc")
        Assert.AreEqual(Configuration.ConnectionTimeoutDefaultValue, Configuration.ConnectionTimeout)
        Configuration.ServerName = String.Empty
        Assert.AreEqual(Configuration.ServerNameDefaultValue, Configuration.ServerName)
        Configuration.DatabaseName = String.Empty
        Assert.AreEqual(Configuration.SAMPLES_DB_NAME, Configuration.DatabaseName)
        ' The value is stored as given and read back with "%" added.
        Configuration.ClusteredIndexFromPercentage = "25"
        Assert.AreEqual("25%", Configuration.ClusteredIndexFromPercentage)
        ' 99999999999 is above Int32.MaxValue (2147483647), so the getter gives 0 instead of
        ' failing.
        Configuration.Write(EConfigurationFields.CYVETOContactID.ToString(), "99999999999")
        Assert.AreEqual(0, Configuration.CYVETOContactID)
    End Sub

    <Test()> _
    Public Sub DatabaseChoiceSelectsTheConnectionString()
        Configuration.SampleDatabaseConnectionString = "Provider=SQLOLEDB.1;Data Source=sample;Initial Catalog=Samples"
        Configuration.ConnectionString = "Provider=SQLOLEDB.1;Data Source=mine;Initial Catalog=Mine;User ID=u;Password=""a;b"""

        Configuration.IsSampleDatabaseSelected = True
        ' Provider is dropped and the quoted password keeps its ';' when the string is rebuilt
        ' with a trailing ';'.
        Assert.AreEqual("Data Source=sample;Initial Catalog=Samples;", Configuration.CurrentConnectionString)

        Configuration.IsMyDatabaseSelected = True
        ' The choices exclude each other: selecting one database clears the sample flag.
        Assert.IsFalse(Configuration.IsSampleDatabaseSelected)
        Assert.AreEqual("Data Source=mine;Initial Catalog=Mine;User ID=u;Password=""a;b"";", Configuration.CurrentConnectionString)

        Configuration.IsNoDatabaseSelected = True
        Assert.AreEqual(String.Empty, Configuration.CurrentConnectionString)

        ' Written straight to the setting rather than through the property, this value reads back
        ' empty, and the current string then falls back to one naming SAMPLES_DB_NAME.
        Configuration.Write(EConfigurationFields.SampleDatabaseConnectionString.ToString(), "not encrypted")
        Configuration.IsSampleDatabaseSelected = True
        Assert.AreEqual(String.Empty, Configuration.SampleDatabaseConnectionString)
        StringAssert.Contains("Initial Catalog=" & Configuration.SAMPLES_DB_NAME & ";", Configuration.CurrentConnectionString)
    End Sub

    <Test()> _
    Public Sub DateCheckChoiceSelectsTheBounds()
        Configuration.IsDateTimeValidationSelected = True
        Assert.AreEqual(Configuration.MinValueOfDateTime, CDate(Configuration.DateFrom))
        ' Each validation choice sets its own bounds: DateTime gives MinValueOfDateTime as
        ' DateFrom, and SmallDateTime gives MaxValueOfSmallDateTime as DateTo.
        Configuration.IsSmallDateTimeValidationSelected = True
        Assert.AreEqual(Configuration.MaxValueOfSmallDateTime, CDate(Configuration.DateTo))
    End Sub

    <Test()> _
    Public Sub ResetDefaultRestoresTheDefaults()
        Configuration.CommandTimeout = 99
        Configuration.TimestampColumnName = "Changed"
        Configuration.ResetDefault()
        Assert.AreEqual(Configuration.CommandTimeoutDefaultValue, Configuration.CommandTimeout)
        Assert.AreEqual(Configuration.TimestampColumnNameDefaultValue, Configuration.TimestampColumnName)
        StringAssert.Contains("Initial Catalog=" & Configuration.SAMPLES_DB_NAME & ";", Configuration.ConnectionString)
        Assert.IsTrue(Configuration.IsNonUSADefaultCollationSelected)
    End Sub

    <Test()> _
    Public Sub SchemaRefreshTimeIsKeptPerDatabase()
        Configuration.SetSchemaDatabaseTime("server.db", New TimeSpan(0, 1, 5))
        ' The second time replaces the first for the same key; an unknown key gives an empty
        ' string, and all entries are kept together as "name=time;" pairs.
        Configuration.SetSchemaDatabaseTime("server.db", New TimeSpan(0, 0, 7))
        Assert.AreEqual("0:00:07", Configuration.GetSchemaDatabaseTime("server.db"))
        Assert.AreEqual(String.Empty, Configuration.GetSchemaDatabaseTime("other"))
        StringAssert.Contains("server.db=0:00:07;", Configuration.ServerDatabaseRefreshSchemaTimeCost)
    End Sub

End Class
End Namespace
