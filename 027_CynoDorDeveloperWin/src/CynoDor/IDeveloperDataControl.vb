' Defines an assembly-internal contract with two parameterless subs for initializing and resetting
' data.
Imports CynoDor.Developer.Win
Namespace Global.CynoDor
Friend Interface IDeveloperDataControl

  Sub InitializeData()

  Sub ResetData()

End Interface
End Namespace
