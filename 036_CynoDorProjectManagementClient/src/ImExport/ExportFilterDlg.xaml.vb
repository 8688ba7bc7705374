' Dialog for editing an export file filter through an ExportFilterDlgVM bound as the DataContext.
' The view model steers the grid through events: a newly inserted entry is selected and opened for
' editing, and a finish request commits the pending edit. Closing the window by any route saves
' the filter.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.Management.Client.ImExport.ViewModel

Namespace ImExport
Public Class ExportFilterDlg

   Private Property ViewModel As ExportFilterDlgVM
   Public Sub New()
      InitializeComponent()
      Me.btnHelp.HelpDirectory = ApplicationInfo.GetInfo().HelpDirectory
      Me.btnHelp.Version = ApplicationInfo.GetInfo().HelpVersion
   End Sub
   ''' <summary>
   ''' Only this constructor creates the view model and hooks up Closing, so the filter is saved on
   ''' close only when the dialog was built with a filter.
   ''' </summary>
   Public Sub New(ByVal filter As ExportDataFileFilter)
      Me.New()
      ViewModel = New ExportFilterDlgVM(filter)
      AddHandler Me.ViewModel.NewEntryInserted, AddressOf ViewModel_NewEntryInserted
      AddHandler Me.ViewModel.DoFinishEditing, AddressOf ViewModel_DoFinishEditing
      AddHandler Me.Closing, AddressOf Window_Closing
      Me.DataContext = Me.ViewModel
   End Sub
   Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
      Me.Close()
   End Sub

   Private Sub ViewModel_DoFinishEditing()
      Me.cntFilterGrid.CommitEdit()
   End Sub

   Private Sub ViewModel_NewEntryInserted(ByVal newEntry As ExportDataFileFilterEntry)
      ' UpdateLayout makes the grid generate a row for the newly added item, so that selecting it,
      ' scrolling to it and starting the edit in the first column can find it.
      cntFilterGrid.UpdateLayout()
      cntFilterGrid.SelectedItem = newEntry
      Me.cntFilterGrid.ScrollIntoView(cntFilterGrid.SelectedItem)
      Me.cntFilterGrid.CurrentCell = New DataGridCellInfo(cntFilterGrid.SelectedItem, cntFilterGrid.Columns(0))
      Me.cntFilterGrid.BeginEdit()
   End Sub


   Private Sub Window_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
      Me.ViewModel.SaveFilter()
   End Sub
End Class
End Namespace
