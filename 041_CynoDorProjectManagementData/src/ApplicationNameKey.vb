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
	' The administration program (036 CynoDor.Management) keeps its start panel under this name.
	Management
	' Names 042 (CynoDor.Project2) uses.
	CynoDor
	CynoDor_City
	General
	Project2
	geoHintText
	' Names 036 (CynoDor.Management) uses.
	CynoDorProject
	CynoDorCity
	CynoDorStartWindow
	ProjektManagement
	ProjektManagementCity
End Enum
