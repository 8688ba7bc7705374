''' <summary>
''' MetaDataEnum attributes reference these values to tie each key enum to its table.
''' </summary>
Public Enum MetaDataTable
	Group
	GroupFolder
	Table
	Column
	User
	UserAppData
	None
	CynoDor
	IC
	DatabasePath
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	UserMetaData
	' Names 036 (CynoDor.Management) uses.
	Tablefield
	Filesystem
	DataSourceGroup
End Enum
