' Stores style definitions as macros whose text is the raw content of the file whose path is
' passed in Argument. Adding and overwriting are allowed only in the user context while that file
' exists. Overwriting also needs a selected, writable macro and a confirmation. Both go through
' GetContent, which reads the file, and MacroStyleItem is a small change-notifying pair of a name
' and a style string.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace Manager.ViewModel
    Public Class ManagerMacroStyleControlVM
        Inherits ManagerMacroContentControlVM

#Region "Properties"

        Protected Overrides Property FileFilter As String = "Style-Dateien (*.txt,*.style)#*.txt;*.style|Alle Dateien (*.*)#*.*"
        Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.Style
        Protected Overrides Property DefaultAddMacroWithGroup As Boolean = False
        Public Overrides Property TopicID As Integer = 20008
        Public Overrides Property DetailsControl As ContentControl = New MacroStyleContentControl

        Public Overrides Property CanAdd As Boolean
            Get
                ' Recomputed on each read from the context and the file on disk; the setter
                ' ignores assignments.
                Return ContextType = ContextType.User AndAlso Argument.IsNotEmpty AndAlso File.Exists(Argument)
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Public Overrides Property CanOverwrite As Boolean
            Get
                Return ContextType = ContextType.User AndAlso Argument.IsNotEmpty AndAlso File.Exists(Argument) AndAlso SelectedMacro.IsNotNull AndAlso SelectedMacro.IsReadonly = False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

#End Region

#Region " Methods "

        Protected Overrides Sub AddItem()
            If CanAdd = False Then
                Exit Sub
            End If

            Dim content = GetContent()
            If content.IsNotEmpty Then
                AddMacro(GetName(), content)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the selected macro's text only after a Yes answer, and only when the file
        ''' yields non-empty content.
        ''' </summary>
        Protected Overrides Sub OverwriteItem()
            If CanOverwrite = False Then
                Exit Sub
            End If

            If Helper.MessageBoxYesNo($"Wollen Sie {SelectedMacro.Name.Highlight()} wirklich überschreiben?", "Warnung", SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) <> MessageBoxResult.Yes Then Exit Sub

            Dim content = GetContent()
            If content.IsNotEmpty Then
                SelectedMacro.Text = content
            End If
        End Sub

        Protected Overrides Function GetContent() As String

            ' The file is checked again here because it may vanish between the CanAdd check and
            ' the read. A missing path gives a message and an empty string, which the callers
            ' treat as nothing to store.
            If Argument.IsEmpty OrElse File.Exists(Argument) = False Then
                Helper.MessageBoxOk("Die Darstellung kann nicht erstellt werden!", SharedUI.Windows.TaskDialog.TaskDialogIcon.ErrorMsg)
                Return ""
            End If

            ' The file is decoded as Windows-1252 (code page 1252) rather than UTF-8, and read
            ' errors are not caught here.
            Dim allText = File.ReadAllText(Argument, Encoding.GetEncoding(1252))
            Return allText

        End Function


#End Region

#Region " Inner Types "

        ''' <summary>
        ''' Bindable item: each setter stores the value and raises PropertyChanged with the
        ''' property's name, even when the value is unchanged.
        ''' </summary>
        Public Class MacroStyleItem
            Inherits ViewModelBase

#Region " Properties "

            Public Property Name As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    _name = value
                    RaisePropertyChanged("Name")
                End Set
            End Property
            Private _name As String

            Public Property Style As String
                Get
                    Return _style
                End Get
                Set(ByVal value As String)
                    _style = value
                    RaisePropertyChanged("Style")
                End Set
            End Property
            Private _style As String

#End Region

#Region " Methods "

            Public Sub New()

            End Sub

#End Region

        End Class

#End Region

    End Class
End Namespace
