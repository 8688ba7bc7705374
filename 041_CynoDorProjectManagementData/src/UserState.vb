''' <summary>
''' Starts at 2 (Sachbearbeiter 2, Auskunft 3), so 0 and 1 are undefined.
''' </summary>
Public Enum UserState
	Sachbearbeiter = 2
	Auskunft
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	[ReadOnly] = Auskunft
	Admin
	Developer
	Locked
	ProjectManagerFrozen
	UserDeactivated
	' Names 042 (CynoDor.Project2) uses.
	RunTimeManagement
End Enum
