''' <summary>
''' NoSelection is last (3), so the default value 0 means Filesystem.
''' </summary>
Public Enum TableTypeEnum
	Filesystem
	Database
	FilesystemOnly
	NoSelection
	Undefined
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	DB = Database
	File = Filesystem
	' Names 042 (CynoDor.Project2) uses.
	Map = Undefined + 10
	' Names 036 (CynoDor.Management) uses.
	Sheet = Undefined + 1
	RASTER = Undefined + 2
End Enum
