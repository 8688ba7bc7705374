Imports System.Windows.Controls

Namespace TreeComboBox
  ''' <summary>
  ''' Combo box for choosing a group folder.
  ''' </summary>
  Public Class GroupFolderComboBox
    Inherits ComboBox

  End Class
End Namespace
