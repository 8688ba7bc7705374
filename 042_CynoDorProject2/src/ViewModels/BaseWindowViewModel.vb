' A Caliburn.Micro screen base for window view models, with overridable Accept, Cancel and Help
' actions that close the attached Window view.
Imports System.Reflection
Imports System.Windows

Namespace ViewModels
Public MustInherit Class BaseWindowViewModel
    Inherits Caliburn.Micro.Screen

    Protected Sub New()
    End Sub

    Protected Overridable Function MyView() As Window
        Return TryCast(GetView(Nothing), Window)
    End Function

    Public Overridable Function CanAccept() As Boolean
        Return True
    End Function

    Public Overridable Sub Accept()
        Dim view As Window = MyView()
        If view Is Nothing Then Return
        ' Reads WPF's private _showingAsDialog field by reflection, because DialogResult may only
        ' be set on a window shown as a dialog. Without that field the window is just closed.
        Dim showingField As FieldInfo = GetType(Window).GetField("_showingAsDialog", BindingFlags.Instance Or BindingFlags.NonPublic)
        If showingField IsNot Nothing AndAlso CBool(showingField.GetValue(view)) Then view.DialogResult = True
        view.Close()
    End Sub

    Public Overridable Function CanCancel() As Boolean
        Return True
    End Function

    Public Overridable Sub Cancel()
        ' Closing without setting DialogResult leaves a dialog's result false.
        Dim view As Window = TryCast(GetView(Nothing), Window)
        view?.Close()
    End Sub

    Public Overridable Sub Help()
    End Sub

End Class
End Namespace
