' Code-behind that passes context type, groups, user and argument straight through to
' MacroControl. It also exposes Refresh for that control. The properties are write-only, so the
' values live only in MacroControl and cannot be read back here.
Imports CynoDor.Project.Management.Client.Manager
Imports ProjectManagementData = CynoDor.Project.ManagementData

Namespace Manager
Public Class NamedViewManager

    ''' <summary>
    ''' The value is forwarded at once, and nothing is stored on this class.
    ''' </summary>
    Public WriteOnly Property ContextType As ContextType
        Set(value As ContextType)
            MacroControl.ContextType = Value
        End Set
    End Property

    Public WriteOnly Property Groups As List(Of ProjectManagementData.Group)
        Set(value As List(Of ProjectManagementData.Group))
            MacroControl.Groups = Value
        End Set
    End Property

    Public WriteOnly Property User As ProjectManagementData.User
        Set(value As ProjectManagementData.User)
            MacroControl.User = Value
        End Set
    End Property

    Public WriteOnly Property Argument As String
        Set(value As String)
            MacroControl.Argument = Value
        End Set
    End Property

    ''' <summary>
    ''' Refresh is handled entirely by MacroControl, so what it reloads depends on the values set
    ''' through the properties above.
    ''' </summary>
    Public Sub Refresh()
        MacroControl.Refresh()
    End Sub
End Class
End Namespace
