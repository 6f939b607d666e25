Option Compare Text

Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.Common

Namespace Schema

	''' <summary>
	''' Views are read from the schemaViews source, ordered by Name, into maylView; each reader
	''' calls CheckSchemaLoaded first.
	''' </summary>
	Public Class SQLSchemaViewList
		Inherits SQLSchemaObjectBase
		Implements System.Collections.IEnumerable

		Protected maylView As ArrayList

		Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

			maylView = New ArrayList()

			mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
			mstrSchemaSourceSQL = "schemaViews"

		End Sub

		'Default Property
		Default Public ReadOnly Property Item(ByVal pstrViewName As String) As SQLSchemaView
			Get

				CheckSchemaLoaded()

				Dim objView As SQLSchemaView

				For Each objView In maylView

					' Matching ignores case because of Option Compare Text; the first match wins,
					' and Nothing is returned when no view matches.
					If objView.Name = pstrViewName Then
						Return (objView)
					End If

				Next

			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal pintDBIndex As Integer) As SQLSchemaView
			Get

				CheckSchemaLoaded()

				Return (CType(maylView(pintDBIndex), SQLSchemaView))

			End Get
		End Property

		Public ReadOnly Property Count() As Integer
			Get

				CheckSchemaLoaded()

				Return (maylView.Count)

			End Get
		End Property

		Protected Overrides Function LoadSchema() As Boolean

			Dim dr As OleDbDataReader
			Dim objView As SQLSchemaView

			dr = GetSchemaDataReader("SELECT * FROM [schemaViews] " & _
									 "ORDER BY [Name]")

			' Cleared before reading, so a reload replaces the views instead of appending copies.
			maylView.Clear()

			Try
			While dr.Read

				objView = New SQLSchemaView(mstrSchemaSourceConnectionString)

				With objView

					.Name = Convert.ToString(dr.Item("Name"))
					.Owner = Convert.ToString(dr.Item("Owner"))
					' The name that the view's script creates, as for triggers and procedures.
					.NameInSQLScript = _
					GetNameFromSQLScript(Convert.ToString(dr.Item("SQLScript")), DatabaseObjectType.View, .Owner)
					.CreateDate = Convert.ToDateTime(dr.Item("CreateDate"))
					.IsVerified = Convert.ToBoolean(dr.Item("Verified"))
					' The setter trims the script and adds one line break; a null column becomes
					' an empty string through Convert.ToString.
					.SQLScript = Convert.ToString(dr.Item("SQLScript"))
					' Convert.ToString turns a null ViewProblem into an empty string, so this
					' property is never Nothing after loading.
					.ViewProblem = Convert.ToString(dr.Item("ViewProblem"))

					maylView.Add(objView)

				End With

			End While

			Finally
			dr.Close()
			End Try

			mbolIsSchemaLoaded = True
			mbolIsSchemaCurrent = True

			Return Nothing

		End Function

		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

			CheckSchemaLoaded()
			Return (maylView.GetEnumerator)

		End Function

	End Class

End Namespace
