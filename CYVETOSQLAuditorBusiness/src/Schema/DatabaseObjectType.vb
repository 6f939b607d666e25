Namespace Schema

	''' <summary>
	''' View and Trigger are the values the schema classes pass to GetNameFromSQLScript and
	''' ReplaceObjectName.
	''' </summary>
	Public Enum DatabaseObjectType

		View = 0
		Proc = 1
		Trigger = 2

	End Enum

End Namespace
