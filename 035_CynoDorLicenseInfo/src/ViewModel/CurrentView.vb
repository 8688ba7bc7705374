' Chooses whether licenses are listed for the application or the user.
Namespace ViewModel
Public Enum CurrentView As Byte
    Application = 1
    User = 2
End Enum
End Namespace
