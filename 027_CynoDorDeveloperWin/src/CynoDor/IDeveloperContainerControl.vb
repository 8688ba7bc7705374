' Interface for controls that expose their child control collection.
Imports CynoDor.Developer.Win
Namespace Global.CynoDor
Friend Interface IDeveloperContainerControl
    Function GetControls() As Control.ControlCollection
End Interface
End Namespace
