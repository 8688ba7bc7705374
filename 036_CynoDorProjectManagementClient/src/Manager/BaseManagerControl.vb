' Base UserControl for manager controls. It offers a bindable Count and overridable members
' (Refresh, RefreshAsync, and setters for context type, groups and read-only mode) that do nothing
' here. Callers can then drive any manager control the same way, while derived controls override
' them to forward to their view models.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.Generic

Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.Manager.ViewModel

Namespace Manager
Public Class BaseManagerControl
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Registered without metadata, so Count defaults to 0 and raises no change callback; derived
    ''' controls set it to publish their item count to bindings.
    ''' </summary>
    Public Shared ReadOnly CountProperty As DependencyProperty = DependencyProperty.Register("Count", GetType(Integer), GetType(BaseManagerControl))

    Public Property Count As Integer
        Get
            Return CType(GetValue(BaseManagerControl.CountProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(BaseManagerControl.CountProperty, value)
        End Set
    End Property



    Public Overridable Sub Refresh()
        'leer, wird überschrieben
    End Sub

    Public Overridable Sub RefreshAsync()
        'leer, wird überschrieben
    End Sub


    Public Overridable WriteOnly Property ContextType As ContextType
        Set(value As ContextType)
            'leer, wird überschrieben
        End Set
    End Property


    Public Overridable WriteOnly Property Groups As List(Of Group)
        Set(value As List(Of Group))
            'leer, wird überschrieben
        End Set
    End Property


    Public Overridable WriteOnly Property IsReadonlyControl As Boolean
        Set(value As Boolean)
            'leer, wird überschrieben
        End Set
    End Property

End Class
End Namespace
