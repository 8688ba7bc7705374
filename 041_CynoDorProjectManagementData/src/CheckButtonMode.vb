''' <summary>
''' Selects whether a check tests the database or the server connection.
''' </summary>
Public Enum CheckButtonMode
	CheckDatabaseConnection
	CheckServerConnection
End Enum
