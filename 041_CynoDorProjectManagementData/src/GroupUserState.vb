''' <summary>
''' Numbering starts at 1 (Modify 1, Write 2, Read 3), so 0 is undefined.
''' </summary>
Public Enum GroupUserState
	Modify = 1
	Write
	Read
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	[ReadOnly] = Read
	NoRight
	Incomplete
	Unlicensed
	UserApplied
	DisabledLoggedIn
	' Names 042 (CynoDor.Project2) uses.
	isMappingEnabled = Modify
	Editor = Write
	Member = Read
	Auto = 20
	' Names 036 (CynoDor.Management) uses.
	Administrator
	Owner
	Inherited
	ExplizitAllow
	ExplizitForbid
	UNKNOWN
	ReadWrite = Write
	EDIT = Write
	Lesen = Read
	Schreiben = Write
	Ändern = Modify
	' Names 042 (CynoDor.Project2) further uses: a group the user sees, a group the user edits.
	Visible = Read
	EditRead = Write
End Enum
