' Backs the dialog that edits the entries of an ExportDataFileFilter. The Add and Delete commands
' change FilterEntries directly. The DoFinishEditing and NewEntryInserted events let the view
' commit any cell still being edited before an insert and then react to the new row. Entry changes
' stay in memory until SaveFilter is called.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.Management.[Shared]
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel


Namespace ImExport.ViewModel
    Public Class ExportFilterDlgVM
        Inherits ViewModelBase


        Public Event NewEntryInserted(newEntry As ExportDataFileFilterEntry)
        Public Event DoFinishEditing()

#Region "Property"

        Private _FileFilter As ExportDataFileFilter
        Public Property FileFilter As ExportDataFileFilter
            Get
                Return _FileFilter
            End Get
            Set(value As ExportDataFileFilter)
                _FileFilter = value
                RaisePropertyChanged(Function() FileFilter)
            End Set
        End Property

        Private _SelectedEntry As ExportDataFileFilterEntry
        Public Property SelectedEntry As ExportDataFileFilterEntry
            Get
                Return _SelectedEntry
            End Get
            Set(value As ExportDataFileFilterEntry)
                _SelectedEntry = value
                RaisePropertyChanged(Function() SelectedEntry)
            End Set
        End Property


#End Region

#Region "Command"

        Private _addCommand As ICommand
        Public ReadOnly Property AddCommand As ICommand
            Get
                ' Always executable. DoFinishEditing is raised before the collection changes, so
                ' an edit in progress is not lost or left attached to the wrong row.
                If _addCommand.IsNull Then _addCommand = New ViewModelCommand(Of ExportFilterDlgVM)(Me, Function() True, Sub() ExecuteAddCommand())
                Return _addCommand
            End Get
        End Property

        Private _deleteCommand As ICommand
        Public ReadOnly Property DeleteCommand As ICommand
            Get
                ' Enabled only while an entry is selected, since the delete prompt reads
                ' SelectedEntry.Entry.
                If _deleteCommand.IsNull Then _deleteCommand = New ViewModelCommand(Of ExportFilterDlgVM)(Me, Function() SelectedEntry.IsNotNull, Sub() ExecuteDeleteCommand())
                Return _deleteCommand
            End Get
        End Property

#End Region

#Region "Command Execute"

        Private Sub ExecuteAddCommand()
            Try
                RaiseEvent DoFinishEditing()
                Dim newEntry = New ExportDataFileFilterEntry("Neuer Filter")
                FileFilter.FilterEntries.Add(newEntry)
                RaiseEvent NewEntryInserted(newEntry)

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteDeleteCommand()
            Try

                Dim message = $"Möchten Sie den Eintrag {SelectedEntry.Entry.Highlight} löschen?"
                ' The entry is removed only after the user answers Yes. Any exception is shown to
                ' the user rather than passed on.
                If Helper.MessageBoxYesNo(message, title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.Yes Then
                    FileFilter.FilterEntries.Remove(SelectedEntry)
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub


#End Region

#Region "Workflow"

        ''' <summary>
        ''' Persistence is handled by the filter itself. Entries added or removed in this dialog are
        ''' not saved until this call.
        ''' </summary>
        Public Sub SaveFilter()
            FileFilter.Save()
        End Sub

        ''' <summary>
        ''' Add and Delete change the entry collection of the filter passed in here.
        ''' </summary>
        Public Sub New(filter As ExportDataFileFilter)
            FileFilter = filter
        End Sub

#End Region


    End Class
End Namespace
