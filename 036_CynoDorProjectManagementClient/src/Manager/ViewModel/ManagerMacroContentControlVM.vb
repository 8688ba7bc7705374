' View model for the macro detail panel that ties the selected macro to a file on disk. The four
' commands (add, assign, export, remove) share one pattern. Each opens the TableBrowser dialog at
' the path stored as Programmpfad, builds the full path, adds .txt when there is no extension, and
' refuses any path outside the managed paths. Add and assign write the macro text into a new file
' or ask before linking an existing one. Export writes the text after confirming an overwrite.
' Remove drops the link and keeps the text only for text files. After each change, notifications
' refresh the macro, its title and the header tooltip.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.SharedUI.Extensions
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared.Types
Imports CynoDor.Project.Management.Client.GroupManagement

Namespace Manager.ViewModel
Public Class ManagerMacroContentControlVM
    Inherits ManagerMacroBaseControlVM

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each entry separates its label from its pattern with # and is separated from the next entry
    ''' with |. Because the property is Overridable, derived panels can supply a different list.
    ''' </summary>
    Protected Overridable Property FileFilter As String = "Text-Dateien (*.txt)#*.txt|Programm-Dateien (*.mbx, *.exe, *.wor)#*.mbx;*.exe;*.wor|Alle Dateien (*.*)#*.*"

    Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.Undefiniert

    Public Overrides Property TopicID As Integer = 20009

    Public Overrides Property DetailsControl As ContentControl = New MacroTextContentControl

#Region "Dateiverknüpfung Add"
    Private _addMacroFileCommand As ICommand
    ''' <summary>
    ''' The command is created on first access and reused afterwards; its can-execute check reads
    ''' CanExecuteAddMacroFileCommand each time.
    ''' </summary>
    Public ReadOnly Property AddMacroFileCommand As ICommand
        Get

            If _addMacroFileCommand.IsNull Then
                _addMacroFileCommand = New SharedUI.Commands.ViewModelCommand(Of ManagerMacroContentControlVM)(Me, Function() CanExecuteAddMacroFileCommand, AddressOf ExecuteAddMacroFileCommand)
            End If
            Return _addMacroFileCommand

        End Get
    End Property
    Private ReadOnly Property CanExecuteAddMacroFileCommand As Boolean
        Get
            ' Linking needs a selected macro and a panel that is not read-only.
            Return SelectedMacro.IsNotNull AndAlso Not IsReadonlyControl
        End Get
    End Property

    Private Sub ExecuteAddMacroFileCommand()
        Dim applicationFilePath As FilePath = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetFilePath("Programmpfad")
        Dim tb As New TableBrowser(TableBrowserMode.AddFile, FileFilter, applicationFilePath)
        ' The dialog's owner is the window that contains Owner, and it is set only when Owner
        ' exists.
        If Owner.IsNotNull Then tb.Owner = Window.GetWindow(Owner)

        ' ok needs the dialog to return True plus both a directory and a file name. Cancelling, or
        ' leaving the file name blank, keeps ok False and changes nothing.
        Dim ok = If(tb.ShowDialog AndAlso tb.FileDirectory.IsNotNull AndAlso tb.FileDirectory.FullName.IsNotEmpty AndAlso
                           tb.FileName.IsNotEmpty, True, False)
        If ok Then
            Dim fullPath As String = IO.Path.Combine(tb.FileDirectory.FullName, tb.FileName)
            ' Only a missing extension gets .txt: a file named run becomes run.txt, while run.mbx
            ' stays as it is.
            If IO.Path.GetExtension(fullPath).IsEmpty Then fullPath += ".txt"

            If Not IsInManagedPath(fullPath) Then
                Helper.MessageBoxWarning($"Die Datei {fullPath.Highlight} liegt nicht in einem durch die Pfadverwaltung verwalteten Pfad")
                Return
            End If
            ' A new file receives the current macro text. An existing file is linked without being
            ' written, after a confirmation if the macro already has text.
            If Not IO.File.Exists(fullPath) Then
                'existiert die Datei nicht, dann speichern wir den Text in der neuen Datei
                SaveSelectedMacro(fullPath)
            Else
                If SelectedMacro.Text.IsNotEmpty Then
                    If [Shared].Helper.MessageBoxYesNo($"Wollen Sie {SelectedMacro.Macro.Name.Highlight} mit dem Inhalt der Datei {fullPath.Highlight} überschreiben?", title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.No Then
                        Return
                    End If
                End If
            End If
            ' A name that contains MacroType.GetNewString is replaced by the file name without its
            ' extension; for example, a path ending in report.txt gives report.
            If SelectedMacro.Macro.Name.ContainsIC(MacroType.GetNewString) Then
                SelectedMacro.Macro.Name = IO.Path.GetFileNameWithoutExtension(fullPath)
            End If
            SelectedMacro.FileName = fullPath
            RaisePropertyChanged(NameOf(SelectedMacro))
            RaisePropertyChanged("SelectedMacro.Title")
            RaisePropertyChanged(NameOf(HeaderTooltip))
        End If
    End Sub
#End Region

#Region "Dateiverknüpfung Assign"
    ''' <summary>
    ''' The backing field is declared below; as with AddMacroFileCommand, the command is built on
    ''' first read.
    ''' </summary>
    Public ReadOnly Property AssignMacroFileCommand As ICommand
        Get

            If _importMacroFileCommand.IsNull Then
                _importMacroFileCommand = New SharedUI.Commands.ViewModelCommand(Of ManagerMacroContentControlVM)(Me, Function() CanExecuteAssignMacroFileCommand, AddressOf ExecuteAssignMacroFileCommand)
            End If
            Return _importMacroFileCommand

        End Get
    End Property
    Private _importMacroFileCommand As ICommand
    Private ReadOnly Property CanExecuteAssignMacroFileCommand As Boolean
        Get
            Return SelectedMacro.IsNotNull AndAlso Not IsReadonlyControl
        End Get
    End Property

    ''' <summary>
    ''' Differs from the add command in two ways: an existing but empty file is filled with the
    ''' macro text, and the FilePathId of the path chosen in the browser is stored on the macro.
    ''' </summary>
    Private Sub ExecuteAssignMacroFileCommand()
        Dim applicationFilePath As FilePath = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetFilePath("Programmpfad")
        Dim tb As New TableBrowser(TableBrowserMode.AddFile, FileFilter, applicationFilePath)
        If Owner.IsNotNull Then tb.Owner = Window.GetWindow(Owner)

        Dim ok = If(tb.ShowDialog AndAlso tb.FileDirectory.IsNotNull AndAlso tb.FileDirectory.FullName.IsNotEmpty AndAlso
                           tb.FileName.IsNotEmpty, True, False)
        If ok Then
            Dim fullPath As String = IO.Path.Combine(tb.FileDirectory.FullName, tb.FileName)
            If IO.Path.GetExtension(fullPath).IsEmpty Then fullPath += ".txt"

            If Not IsInManagedPath(fullPath) Then
                Helper.MessageBoxWarning($"Die Datei {fullPath.Highlight} liegt nicht in einem durch die Pfadverwaltung verwalteten Pfad")
                Return
            End If
            If IO.File.Exists(fullPath) Then
                Dim finfo As New IO.FileInfo(fullPath)
                ' A length of 0 means no content would be lost, so the macro text is written
                ' without asking.
                If finfo.Length <= 0 Then
                    SaveSelectedMacro(fullPath)
                Else
                    'existiert die Datei bereits und hat schon einen Inhalt, dann fragen wir, ob wir den Text überschreiben wollen
                    Try
                        If SelectedMacro.Text.IsNotEmpty Then
                            If [Shared].Helper.MessageBoxYesNo($"Wollen Sie {SelectedMacro.Macro.Name.Highlight} mit dem Inhalt der Datei {fullPath.Highlight} überschreiben?", title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.No Then
                                Return
                            End If
                        End If
                    Catch
                        'das if im Try kracht trotz Filecheck manchmal wegen irgendwelcher Zugriffsprobleme.
                        'dann gibt es keinen Inhalt
                    End Try
                End If
            Else
                'existiert die Datei nicht, dann speichern wir den Text in der neuen Datei
                SaveSelectedMacro(fullPath)
            End If
            If SelectedMacro.Macro.Name.ContainsIC(MacroType.GetNewString) Then
                SelectedMacro.Macro.Name = IO.Path.GetFileNameWithoutExtension(fullPath)
            End If
            ' Only this command records FilePathId; the add command sets FileName alone.
            SelectedMacro.FilePathId = tb.SelectedFilePath.FilePathID
            SelectedMacro.FileName = fullPath
            RaisePropertyChanged(NameOf(SelectedMacro))
            RaisePropertyChanged("SelectedMacro.Title")
            RaisePropertyChanged(NameOf(HeaderTooltip))
        End If
    End Sub
#End Region

#Region "Dateiverknüpfung Export"
    Public ReadOnly Property ExportMacroFileCommand As ICommand
        Get

            If _exportMacroFileCommand.IsNull Then
                _exportMacroFileCommand = New SharedUI.Commands.ViewModelCommand(Of ManagerMacroContentControlVM)(Me, Function() CanExecuteExportMacroFileCommand, AddressOf ExecuteExportMacroFileCommand)
            End If
            Return _exportMacroFileCommand

        End Get
    End Property
    Private _exportMacroFileCommand As ICommand
    Private ReadOnly Property CanExecuteExportMacroFileCommand As Boolean
        Get
            Return SelectedMacro.IsNotNull AndAlso Not IsReadonlyControl
        End Get
    End Property

    ''' <summary>
    ''' Export writes the macro text to the chosen file but never changes FileName, so the macro's
    ''' existing link stays as it was.
    ''' </summary>
    Private Sub ExecuteExportMacroFileCommand()
        Dim applicationFilePath As FilePath = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetFilePath("Programmpfad")
        Dim tb As New TableBrowser(TableBrowserMode.ExportFile, FileFilter, applicationFilePath)
        If Owner.IsNotNull Then tb.Owner = Window.GetWindow(Owner)

        Dim ok = If(tb.ShowDialog AndAlso tb.FileDirectory.IsNotNull AndAlso tb.FileDirectory.FullName.IsNotEmpty AndAlso
                           tb.FileName.IsNotEmpty, True, False)
        If ok Then
            Dim fullPath As String = IO.Path.Combine(tb.FileDirectory.FullName, tb.FileName)
            If IO.Path.GetExtension(fullPath).IsEmpty Then fullPath += ".txt"

            If Not IsInManagedPath(fullPath) Then
                Helper.MessageBoxWarning($"Die Datei {fullPath.Highlight} liegt nicht in einem durch die Pfadverwaltung verwalteten Pfad")
                Return
            End If
            'existiert die Datei bereits, dann fragen wir, ob wir den Text überschreiben wollen
            If IO.File.Exists(fullPath) Then
                ' Declining leaves the file untouched and returns before anything is written.
                If [Shared].Helper.MessageBoxYesNo($"Wollen Sie die Datei {fullPath.Highlight} überschreiben?", title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.No Then
                    Return
                End If
            End If

            SaveSelectedMacro(fullPath)
            RaisePropertyChanged(NameOf(SelectedMacro))
            RaisePropertyChanged(NameOf(HeaderTooltip))
        End If
    End Sub
#End Region

#Region "Dateiverknüpfung Remove"
    Public ReadOnly Property RemoveMacroFileCommand As ICommand
        Get

            If _removeMacroFileCommand.IsNull Then
                _removeMacroFileCommand = New SharedUI.Commands.ViewModelCommand(Of ManagerMacroContentControlVM)(Me, Function() CanExecuteRemoveMacroFileCommand, AddressOf ExecuteRemoveMacroFileCommand)
            End If
            Return _removeMacroFileCommand

        End Get
    End Property
    Private _removeMacroFileCommand As ICommand
    Private ReadOnly Property CanExecuteRemoveMacroFileCommand As Boolean
        Get
            ' Enabled when the macro has a FilePath; unlike the other three commands, it does not
            ' consult IsReadonlyControl.
            Return SelectedMacro.IsNotNull AndAlso SelectedMacro.Macro.IsNotNull AndAlso SelectedMacro.Macro.FilePath.IsNotNull
        End Get
    End Property

    Private Sub ExecuteRemoveMacroFileCommand()
        If [Shared].Helper.MessageBoxYesNo($"Wollen Sie die Verknüpfung zu der Datei {SelectedMacro.FileName.Highlight} aufheben?", title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.No Then
            Return
        End If
        ' Text survives only for a text file with content. For any other file type the macro text
        ' is set to an empty string once the link is removed.
        Dim t As String = ""
        If SelectedMacro.Text.IsNotEmpty AndAlso SelectedMacro.IsTextFile Then
            t = SelectedMacro.Text
        End If
        SelectedMacro.FileName = ""
        SelectedMacro.Text = t
        RaisePropertyChanged(NameOf(SelectedMacro))
        RaisePropertyChanged("SelectedMacro.Title")
        RaisePropertyChanged(NameOf(HeaderTooltip))
    End Sub
#End Region

    Private Sub SaveSelectedMacro(fullPath As String)
        ' Writes with code page 1252 and replaces any existing content. The callers have already
        ' checked the path and asked about overwriting wherever they ask.
        IO.File.WriteAllText(fullPath, SelectedMacro.Text, Text.Encoding.GetEncoding(1252))
    End Sub

    ''' <summary>
    ''' Prefix check: a path counts as managed when StartsWithIC finds that it begins with the
    ''' NetworkPath of any stored file path. If no paths are stored, the result is False.
    ''' </summary>
    Private Function IsInManagedPath(newFilePath As String) As Boolean
        Dim result As Boolean = False
        Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            If projektManagementDataStoreBL.GetFilePath.Any(Function(fp) newFilePath.StartsWithIC(fp.NetworkPath)) Then
                result = True
            End If
        End Using
        Return result
    End Function
End Class
End Namespace
