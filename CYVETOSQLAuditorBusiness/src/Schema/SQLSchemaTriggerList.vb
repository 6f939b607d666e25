Option Compare Text

Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.Common

Namespace Schema

	''' <summary>
	''' Triggers are read from the schemaTriggers source, ordered by TriggerName, into maylTrigger;
	''' readers call CheckSchemaLoaded before they use the list.
	''' </summary>
	Public Class SQLSchemaTriggerList
		Inherits SQLSchemaObjectBase
		Implements System.Collections.IEnumerable

		Protected maylTrigger As ArrayList

		Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

			maylTrigger = New ArrayList()

			mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
			mstrSchemaSourceSQL = "schemaTriggers"

		End Sub

		'Default Property
		Default Public ReadOnly Property Item(ByVal pstrTriggerName As String) As SQLSchemaTrigger
			Get

				CheckSchemaLoaded()

				Dim objTrigger As SQLSchemaTrigger

				For Each objTrigger In maylTrigger

					' Matching ignores case because of Option Compare Text; the first match is
					' returned, and Nothing when no trigger has that name.
					If objTrigger.Name = pstrTriggerName Then
						Return (objTrigger)
					End If

				Next

			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal pintDBIndex As Integer) As SQLSchemaTrigger
			Get

				CheckSchemaLoaded()

				' An index outside 0 to Count - 1 makes the ArrayList throw.
				Return (CType(maylTrigger(pintDBIndex), SQLSchemaTrigger))

			End Get
		End Property

		Public ReadOnly Property Count() As Integer
			Get

				CheckSchemaLoaded()

				Return (maylTrigger.Count)

			End Get
		End Property

		Protected Overrides Function LoadSchema() As Boolean

			Dim dr As OleDbDataReader
			Dim objTrigger As SQLSchemaTrigger

			dr = GetSchemaDataReader("SELECT * FROM [schemaTriggers] " & _
									 "ORDER BY [TriggerName]")

			' Cleared first so that a reload replaces the triggers instead of appending copies.
			maylTrigger.Clear()

			Try
			While dr.Read

				objTrigger = New SQLSchemaTrigger(mstrSchemaSourceConnectionString)

				With objTrigger

					.Name = Convert.ToString(dr.Item("TriggerName"))
					.Owner = Convert.ToString(dr.Item("TriggerOwner"))
					' Parsed from the raw, untrimmed SQLScript column; it reads .Owner, so Owner
					' must be assigned on the line before this one.
					.NameInSQLScript = GetNameFromSQLScript(Convert.ToString(dr.Item("SQLScript")), DatabaseObjectType.Trigger, .Owner)
					.TriggerForObject = Convert.ToString(dr.Item("TriggerFor"))
					.TriggerForName = Convert.ToString(dr.Item("TriggerForName"))
					.TriggerForOwner = Convert.ToString(dr.Item("TriggerForOwner"))
					.IsInsert = Convert.ToBoolean(dr.Item("Insert"))
					.IsUpdate = Convert.ToBoolean(dr.Item("Update"))
					.IsDelete = Convert.ToBoolean(dr.Item("Delete"))
					.Type = Convert.ToString(dr.Item("Type"))
					.CreateDate = Convert.ToDateTime(dr.Item("CreateDate"))
					' Assigned last; the setter trims the text and adds one line break, whereas
					' the name above was parsed from the untrimmed text.
					.SQLScript = Convert.ToString(dr.Item("SQLScript"))

					maylTrigger.Add(objTrigger)

				End With

			End While

			Finally
			dr.Close()
			End Try

			' Both flags are set only after every row has been read and the reader has been
			' closed.
			mbolIsSchemaLoaded = True
			mbolIsSchemaCurrent = True

			Return Nothing

		End Function

		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			CheckSchemaLoaded()
			Return (maylTrigger.GetEnumerator)

		End Function

	End Class

End Namespace
