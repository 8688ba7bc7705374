' Declares a callback type that receives a status text string.
Namespace Global.CynoDor.Developer
Public Delegate Sub StatusSetterDelegate(ByVal txt As String)
End Namespace
