' Configures the shared macro content view model for plain text macros. It supplies the text macro
' type, a help topic number, a text details control and a file filter, and it hides the overwrite
' command.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.ManagementData

Namespace Manager.ViewModel
  Public Class ManagerMacroTextControlVM
    Inherits ManagerMacroContentControlVM

#Region "Overrides"

    Protected Overrides Property FileFilter As String = "Text-Dateien (*.txt)#*.txt|Programm-Dateien (*.mbx, *.exe, *.wor)#*.mbx;*.exe;*.wor|Alle Dateien (*.*)#*.*"
    Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.Text
    Public Overrides Property TopicID As Integer = 20009
    Public Overrides Property DetailsControl As ContentControl = New MacroTextContentControl
    Public Overrides Property OverwriteCommandVisible As Visibility = Visibility.Collapsed

#End Region

  End Class
End Namespace
