' Minimal INotifyPropertyChanged implementation: subclasses call RaisePropertyChanged with a
' property name, which is passed unchecked to every PropertyChanged subscriber.
Imports System.ComponentModel

Namespace ViewModel
Public Class NotifyChanged
    Implements INotifyPropertyChanged

#Region "Events"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Methods"

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

End Class
End Namespace
