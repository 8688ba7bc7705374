Imports System.Globalization
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ViewModel

Namespace Manager
  ''' <summary>
  ''' Check of the group chosen for a macro in the macro grid: a placeholder entry (no group
  ''' behind it) is not a group.
  ''' </summary>
  Public Class GroupValidationRule
    Inherits ValidationRule

    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
      Dim item = TryCast(value, GroupTreeViewItem)
      If item IsNot Nothing AndAlso item.IsEmptyItem AndAlso Not item.CheckGroup Then Return New ValidationResult(False, "Keine gültige Gruppe")
      Return ValidationResult.ValidResult
    End Function

  End Class
End Namespace
