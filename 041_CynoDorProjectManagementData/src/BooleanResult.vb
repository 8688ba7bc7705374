''' <summary>
''' Carries a Boolean outcome together with a free-text message about it.
''' </summary>
Public Structure BooleanResult
	Public Message As String
	Public Value As Boolean
End Structure
