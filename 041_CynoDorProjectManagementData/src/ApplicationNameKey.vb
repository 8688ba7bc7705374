''' <summary>
''' Project and City mirror the CynoDorAppType values; All has no counterpart there.
''' </summary>
Public Enum ApplicationNameKey
	[Project]
	[City]
	[All]
End Enum
