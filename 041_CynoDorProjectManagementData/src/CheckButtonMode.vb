''' <summary>
''' Selects whether a check tests the database or the server connection.
''' </summary>
Public Enum CheckButtonMode
	CheckDatabaseConnection
	CheckServerConnection
	' Names 036 (CynoDor.Management) uses: no check, choose an entry, choose an entry or create the database.
	None
	[Select]
	SelectOrDirectory
End Enum
