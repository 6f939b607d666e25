Namespace Schema

	''' <summary>
	''' UseLogic is 0, so a variable of this type starts as UseLogic until it is assigned.
	''' </summary>
	Public Enum SQLSchemaRelationCheckType

		UseLogic
		CheckDataIntegrityOnCreate
		IgnoreDataIntegrityOnCreate

	End Enum

End Namespace
