Namespace Rules

	''' <summary>
	''' Follows the usual .NET event shape of a sender plus an event-arguments object.
	''' </summary>
	Public Delegate Sub RuleEventHandler(ByVal sender As Object, ByVal e As RuleEventArgs)

End Namespace
