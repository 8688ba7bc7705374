''' <summary>
''' Project and City mirror the CynoDorAppType values; All has no counterpart there.
''' </summary>
Public Enum ApplicationNameKey
	[Project]
	[City]
	[All]
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	Standard
	ApplicationType
	MultiSQLEditor
	' Names 042 (CynoDor.Project2) uses.
	CynoDor
	CynoDor_City
	General
	Project2
	geoHintText
End Enum
