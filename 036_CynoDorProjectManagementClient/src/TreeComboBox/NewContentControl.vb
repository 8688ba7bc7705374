Imports System.Windows.Controls

Namespace TreeComboBox
  ''' <summary>
  ''' Base of the controls that ask for a new entry of a tree combo box; Result is the value entered.
  ''' </summary>
  Public MustInherit Class NewContentControl
    Inherits UserControl

    ''' <summary>
    ''' Name proposed for a new folder (numbered when taken).
    ''' </summary>
    Protected Const NewFolderName As String = "Neuer Ordner"

    Public MustOverride ReadOnly Property Result As Object

  End Class
End Namespace
