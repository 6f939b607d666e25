Namespace Schema

	''' <summary>
	''' AllRelations is 0 and is therefore what an unassigned variable of this type holds.
	''' </summary>
	Public Enum SQLSchemaRelationType

		AllRelations
		ParentRelations
		ChildRelations

	End Enum

End Namespace
