' Hosts the settings of one selected table: a lazily created TableControlVM, the Tablemetaview
' metadata control and the ColumnSettingsControl. Assigning SelectedTable passes the table to the
' view model and points the metadata view at that table's data. Events are relayed between the
' parts. A column change re-runs the column settings' ChangeColumnsCommand, a title-icon metadata
' change updates the icon filename, and the view model's NameChanged is re-raised as this
' control's NameChanged. Switching tabs reloads the metadata view and refreshes a MetaDataControl
' tab.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.ManagementData

Namespace GroupManagement
  Partial Public Class TableControl
    Inherits BaseManagementControl

#Region "Fields"

    ''' <summary>
    ''' Re-raised from the view model's NameChanged; the delegate takes the item ByRef, so a handler
    ''' that replaces it hands the new reference back through Table_NameChanged.
    ''' </summary>
    Public Event NameChanged As NameChangedEventHandler

    Private _viewModel As TableControlVM

    Public Shared ReadOnly SelectedTableProperty As DependencyProperty = DependencyProperty.Register("SelectedTable",
                                                                GetType(Client.ViewModel.TableTreeViewItem),
                                                                GetType(TableControl),
                                                                New PropertyMetadata(Nothing,
                                                                                     AddressOf SelectedTablePropertyChanged))

#End Region 'Fields

#Region "Constructors"

    Public Sub New()

      InitializeComponent()

      ' An exception here is shown and swallowed so the control still constructs, but every
      ' subscription after the failing line is then left out.
      Try
        Me.DataContext = Me.ViewModel
        AddHandler Me.ViewModel.ColumnChanged, AddressOf ViewModel_ColumnChanged
        AddHandler Tablemetaview.ViewModel.MetaDataChanged, AddressOf Tablemetaview_MetaDataChanged
      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

#End Region 'Constructors

#Region "Properties"


    Public Shadows Property SelectedTable As Client.ViewModel.TableTreeViewItem
      Get
        Return GetValue(SelectedTableProperty)
      End Get
      Set(value As Client.ViewModel.TableTreeViewItem)
        SetValue(SelectedTableProperty, value)
      End Set
    End Property

    Private Shared Sub SelectedTablePropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      Dim obj As TableControl = sender
      obj.SelectedTable_Changed(sender, e)
    End Sub

    Public ReadOnly Property ViewModel As TableControlVM
      Get
        ' First access creates the view model with this control as Owner and subscribes
        ' NameChanged once; assigning DataContext in the constructor triggers this.
        If _viewModel.IsNull Then
          _viewModel = New TableControlVM With {.Owner = Me}
          AddHandler _viewModel.NameChanged, AddressOf Table_NameChanged
        End If
        Return _viewModel
      End Get
    End Property

#End Region 'Properties

#Region "Methods"


    Public Sub Refresh()
      Tablemetaview.Refresh()
    End Sub

    Private Sub RefreshTab()

      Dim selItem = SelectedTable
      ' With no selection, the metadata view keeps its previous data object and is not refreshed.
      If selItem IsNot Nothing Then
        Tablemetaview.ViewModel.DataObjekt = selItem.Table

        Tablemetaview.Refresh()

      End If
    End Sub

    Private Sub TableNameLostFocus(sender As Object, e As RoutedEventArgs)

      ' Does nothing when no table is selected.
      If SelectedTable IsNot Nothing Then
        SelectedTable.AddTableToRecycleBin()
      End If

    End Sub

    Private Sub ViewModel_ColumnChanged()

      ColumnSettingsControl.ViewModel.ChangeColumnsCommand.Execute(Nothing)
    End Sub

    Private Sub Table_NameChanged(ByRef item As Client.ViewModel.TableTreeViewItem)
      RaiseEvent NameChanged(item)
    End Sub

    Private Sub Tablemetaview_MetaDataChanged(data As Object)
      ' TryCast gives Nothing for anything other than TableMetaData, so such changes are ignored;
      ' only the entry whose Key equals the TableTitleIcon name updates the icon.
      Dim props As TableMetaData = TryCast(data, TableMetaData)
      If props IsNot Nothing Then
        If props.Key = TableMetaDataKey.TableTitleIcon.ToString Then
          Me.ViewModel.SelectedTable.UpdateIconFilename()

        End If

      End If
    End Sub

    Private Sub TabControl1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles TabControl1.SelectionChanged
      ' SelectionChanged also bubbles up from selectors inside the tabs; the Source check limits
      ' the reload to tab switches, and Handled stops the event at this control. Nothing is
      ' reloaded before the control is loaded.
      If Me.IsLoaded Then
        If TypeOf e.Source Is TabControl Then
          RefreshTab()
          e.Handled = True
        End If
      End If

      ' This block runs whether or not the control is loaded, so the selected tab's
      ' MetaDataControl is refreshed on every tab switch.
      If e IsNot Nothing Then
        If TypeOf e.Source Is TabControl Then
          Dim s As ContentControl = CType(CType(sender, TabControl).SelectedItem, ContentControl)
          If TypeOf s.Content Is MetaDataControl Then
            CType(s.Content, MetaDataControl).Refresh()
          End If
        End If

      End If
    End Sub

    ''' <summary>
    ''' Also copies the view model's readonly flag to the metadata view, so that view follows this
    ''' control's mode for the newly assigned table.
    ''' </summary>
    Private Sub SelectedTable_Changed(sender As Object, dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)

      Me.ViewModel.SelectedTable = Me.SelectedTable
      Tablemetaview.ViewModel.DataObjekt = SelectedTable.Table
      Tablemetaview.ViewModel.IsReadonlyControl = Me.ViewModel.IsReadonlyControl
    End Sub

    Private Sub Tablemetaview_Loaded(sender As Object, e As RoutedEventArgs) Handles Tablemetaview.Loaded

    End Sub

#End Region 'Methods

#Region "Delegates"

    Public Delegate Sub NameChangedEventHandler(ByRef item As Client.ViewModel.TableTreeViewItem)

#End Region 'Delegates

  End Class
End Namespace
