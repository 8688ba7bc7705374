Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace Manager.ViewModel
  ''' <summary>
  ''' Base of the macro editors of the manager: list of the macros of one MacroType, the selected
  ''' macro and add, overwrite, delete, copy.
  ''' </summary>
  Public MustInherit Class ManagerMacroBaseControlVM
    Inherits BaseManagerControlVM

    Protected Overridable Property MacroType As MacroTypeEnum
    Protected Overridable Property DefaultAddMacroWithGroup As Boolean = True
    Public Overridable Property DetailsControl As ContentControl
    Public Overridable Property ColumnGroupFolderVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnGroupVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnMenuVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnButtonPadVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnButtonPadIconVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnSortVisible As Visibility = Visibility.Visible

    Protected Overridable Sub SelectedMacroChanged(macroVM As MacroVM)
    End Sub

    Protected Overridable Function GetContent() As String
      Return Nothing
    End Function

  End Class
End Namespace
