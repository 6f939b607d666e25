''' <summary>
''' Each member's number is set explicitly, so reordering the members does not change their
''' values.
''' </summary>
Public Enum UsageLogJobType

	Logon = 0
	RefreshSchema = 1
	Rules = 2
	None = 3

End Enum
