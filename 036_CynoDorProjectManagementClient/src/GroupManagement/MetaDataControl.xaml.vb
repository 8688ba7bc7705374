Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.ManagementData
Imports System.ComponentModel
Imports System.Windows.Markup

Namespace GroupManagement
  Partial Public Class MetaDataControl
    Inherits System.Windows.Controls.UserControl

#Region "Fields"


    Private _viewModel As MetaDataControlVM

#End Region 'Fields

#Region "Constructors"

    ''' <summary>
    ''' The view model is the data context of the inner grid only. The control's own DataContext
    ''' stays inherited from its parent.
    ''' </summary>
    Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      UserControlGrid.DataContext = ViewModel
    End Sub


#End Region 'Constructors

#Region "Properties"

    Public ReadOnly Property ViewModel As MetaDataControlVM
      Get
        If _viewModel Is Nothing Then
          _viewModel = New MetaDataControlVM With {.Owner = Me}

        End If
        Return _viewModel
      End Get

    End Property

    ''' <summary>
    ''' The default Table does not invoke TypePropertyChanged. Only an explicitly set value reaches
    ''' the view model.
    ''' </summary>
    Public Shared ReadOnly TypeProperty As DependencyProperty = DependencyProperty.Register("Type",
                                                               GetType(MetaDataTable),
                                                               GetType(MetaDataControl),
                                                               New PropertyMetadata(MetaDataTable.Table,
                                                                                    AddressOf TypePropertyChanged))

    ''' <summary>
    ''' Definiert den Parameter von type:MetaDataTable der als Überschrift angezeigt wird
    ''' </summary>
    ''' <value>value:MetaDataTable Der Typ von Eigenschaft der angezeigt werden soll</value>
    ''' <returns>type:MetaDataTable der aktuell ausgewählter Typ von Eigenschaft</returns>
    Public Shadows Property Type As MetaDataTable
      Get
        Return GetValue(TypeProperty)
      End Get
      Set(value As MetaDataTable)
        SetValue(TypeProperty, value)
      End Set
    End Property

    ''' <summary>
    ''' Changes made through the property setter, a binding or SetValue are passed to the view model
    ''' by the change callback.
    ''' </summary>
    Public Shared ReadOnly IsReadonlyControlProperty As DependencyProperty = DependencyProperty.Register("IsReadonlyControl",
                                                               GetType(Boolean),
                                                               GetType(MetaDataControl),
                                                               New PropertyMetadata(False,
                                                                                    AddressOf IsReadonlyControlPropertyChanged))

    ''' <summary>
    ''' Setzt das Kontrol im "Readonly" Modus. Das heißt keine Daten kann bearbeitet oder gelöscht werden.
    ''' Nur Suche und Sortierung Funktionen sind verfügbar.
    ''' </summary>
    Public Shadows Property IsReadonlyControl As Boolean
      Get
        Return GetValue(IsReadonlyControlProperty)
      End Get
      Set(value As Boolean)
        SetValue(IsReadonlyControlProperty, value)
        ViewModel.IsReadonlyControl = value
      End Set
    End Property

#End Region 'Properties

#Region "Methods"

    Private Shared Sub TypePropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      Dim obj As MetaDataControl = sender
      obj.ViewModel.Type = CType(e.NewValue, MetaDataTable)

    End Sub

    Private Shared Sub IsReadonlyControlPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      Dim obj As MetaDataControl = sender
      obj.ViewModel.IsReadonlyControl = CBool(e.NewValue)

    End Sub


    ''' <summary>
    ''' Aktuallisiereung der Eigenschaften vom Objekt.
    ''' </summary>
    Public Overridable Sub Refresh()

    End Sub

    ''' <summary>
    ''' Asynchrone Aktuallisiereung der Eigenschaften vom Objekt.
    ''' </summary>
    Public Overridable Sub RefreshAsync()

    End Sub


    Private Sub MetaDataGrid_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles MetaDataGrid.MouseDoubleClick

      Try
        Dim grid As DataGrid = CType(sender, DataGrid)

        ' Double-clicks without a selected row are ignored. If the row type does not match Type,
        ' the cast throws and the error is shown through the catch below.
        If grid.SelectedItem IsNot Nothing Then
          Select Case Type
            Case MetaDataTable.GroupFolder
              ViewModel.SelectedMetaDataItem = CType(grid.SelectedItem, GroupFolderMetaData)

            Case MetaDataTable.Group
              ViewModel.SelectedMetaDataItem = CType(grid.SelectedItem, GroupMetaData)

            ' SelectedMetaDataItem keeps its previous value here, while the edit command below
            ' still runs with the selected row.
            Case MetaDataTable.Table
              ' ist hier immer null, muss von der Table-View weitergegeben werden
            Case MetaDataTable.Tablefield
              ViewModel.SelectedMetaDataItem = CType(grid.SelectedItem, TableMetaData)

            Case MetaDataTable.User
              ViewModel.SelectedMetaDataItem = CType(grid.SelectedItem, UserMetaData)

          End Select
          ' This runs for every Type, including values not listed above.
          ViewModel.ExecuteEditMetaDataCommand(grid.SelectedItem)
        End If
      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

#End Region 'Methods

  End Class
End Namespace
