''' <summary>
''' Starts at 2 (Sachbearbeiter 2, Auskunft 3), so 0 and 1 are undefined.
''' </summary>
Public Enum UserState
	Sachbearbeiter = 2
	Auskunft
End Enum
