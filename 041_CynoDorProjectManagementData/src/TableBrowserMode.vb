''' <summary>
''' Implicit numbering runs from Table = 0 to FileOpen = 4.
''' </summary>
Public Enum TableBrowserMode
	Table
	File
	FilePath ' do not use local path
	FileSave
	FileOpen
	' Names 036 (CynoDor.Management) uses.
	Browse
	AddFile
	ExportFile
	OpenSaveFile
	Edit
	Export
	Import
End Enum
