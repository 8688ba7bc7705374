''' <summary>
''' Numbering starts at 1 (Modify 1, Write 2, Read 3), so 0 is undefined.
''' </summary>
Public Enum GroupUserState
	Modify = 1
	Write
	Read
End Enum
