' Lets a developer control hand out the child controls it hosts as a collection.
Imports CynoDor.Developer
Namespace Global.CynoDor
    Friend Interface IDeveloperContainerControl
        Function GetControls() As Control.ControlCollection
    End Interface

End Namespace
