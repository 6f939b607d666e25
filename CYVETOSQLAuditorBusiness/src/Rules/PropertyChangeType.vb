Namespace Rules

	''' <summary>
	''' Members are numbered implicitly from zero, so Unknown is what an unassigned variable holds.
	''' </summary>
	Public Enum PropertyChangeType

		Unknown
		SetTrue
		SetFalse
		NoChange

	End Enum

End Namespace
