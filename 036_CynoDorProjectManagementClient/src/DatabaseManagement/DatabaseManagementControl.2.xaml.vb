' Code-behind part of the database management control that offers PropertyChanged for data binding
' and hands the OK button's routed event to the view model's OkCommand, so the command logic stays
' in the view model.
Imports System.ComponentModel
Imports System.Windows
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel

Namespace DatabaseManagement
   ''' <summary>
   ''' Interaktionslogik für DatabaseManagementControl.xaml
   ''' </summary>
   Partial Public Class DatabaseManagementControl
      Implements INotifyPropertyChanged

      Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Fields"
      ' Event DatabaseCreated, New, AllowDbCreation and the view model stand in DatabaseManagementControl.xaml.vb.
      Private _backupParent As Boolean
#End Region


#Region "Private Methods and Event Handler"

      ''' <summary>
      ''' Both the IsChecked case and every other property name fall through without action, so no
      ''' view-model property change runs code here.
      ''' </summary>
      Private Sub ViewmodelPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _viewModel.PropertyChanged
         Select Case e.PropertyName
            Case "IsChecked"

            Case Else
               'nada macchen
         End Select
      End Sub

#End Region

      Private Sub OnOkCommand(obj As Object, e As RoutedEventArgs)
         ' The RoutedEventArgs object itself becomes the command parameter.
         ViewModel.OkCommand.Execute(e)
      End Sub
      Private Sub CheckBox_Checked(sender As Object, e As RoutedEventArgs)

      End Sub
   End Class
End Namespace
