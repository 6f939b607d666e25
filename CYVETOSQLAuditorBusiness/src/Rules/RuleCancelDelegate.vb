Namespace Rules

	''' <summary>
	''' Takes no arguments and hands a single Boolean back to whoever invokes it.
	''' </summary>
	Public Delegate Function RuleCancelDelegate() As Boolean

End Namespace
