Namespace Schema

	''' <summary>
	''' Numbering is implicit, so None is 0 and is the value of an unassigned variable.
	''' </summary>
	Public Enum SQLSchemaDefaultType

		None
		Column
		Database

	End Enum

End Namespace
