' Hosts the column settings of one table and keeps a lazily created ColumnSettingsVM in step with
' three dependency properties. Each property's static change callback casts the sender back to
' this view and calls an instance handler. That handler copies the current property value onto the
' view model. In the other direction, the view model can ask the view to abandon an edit through
' its CancelEdit event, which is wired when the view model is first created. InitializeComponent
' must run before ControlGrid is touched, and reading ViewModel in the constructor creates the
' view model before any binding needs it.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel

Namespace GroupManagement
  Partial Public Class ColumnSettingsView
    Inherits UserControl
#Region "Constructors"

    ''' <summary>
    ''' Reading ViewModel here creates the view model and subscribes CancelEdit, so the grid's
    ''' bindings resolve against the same instance that the property callbacks later update.
    ''' </summary>
    Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      ControlGrid.DataContext = Me.ViewModel
    End Sub

#End Region 'Constructors

#Region "Fields"

    ''' <summary>
    ''' The change callback fires only when the stored value actually changes, so the default
    ''' Nothing is never pushed; until a table is assigned, the view model keeps whatever
    ''' SelectedTable it started with.
    ''' </summary>
    Public Shared ReadOnly SelectedTableProperty As DependencyProperty = DependencyProperty.Register("SelectedTable",
                                                                GetType(Client.ViewModel.TableTreeViewItem),
                                                                GetType(ColumnSettingsView),
                                                                New PropertyMetadata(Nothing,
                                                                                     AddressOf SelectedTablePropertyChanged))



    ''' <summary>
    ''' Setting False while the value is already False raises no callback, so the view model only
    ''' hears about HasModify after it first becomes True or is changed back.
    ''' </summary>
    Public Shared ReadOnly HasModifyProperty As DependencyProperty = DependencyProperty.Register("HasModify",
                                                              GetType(Boolean),
                                                              GetType(ColumnSettingsView),
                                                              New PropertyMetadata(False, AddressOf HasModifyPropertyChanged))

    Public Shared ReadOnly IsReadonlyControlProperty As DependencyProperty = DependencyProperty.Register("IsReadonlyControl",
                                      GetType(Boolean),
                                        GetType(ColumnSettingsView),
                                     New PropertyMetadata(False, AddressOf IsReadonlyControlPropertyChanged))


    Private WithEvents _viewmodel As ColumnSettingsVM

#End Region 'Fields

#Region "Properties"

    ''' <summary>
    '''  Zugriffseigenschaft zur Liste der Spalten
    ''' </summary>
    ''' <value>value:TableTreeViewItem zuzuweisende Liste der Spalten</value>
    ''' <returns>Liste der Spalten</returns>
    Public Shadows Property SelectedTable As Client.ViewModel.TableTreeViewItem
      Get
        Return GetValue(SelectedTableProperty)
      End Get
      Set(value As Client.ViewModel.TableTreeViewItem)
        SetValue(SelectedTableProperty, value)
      End Set
    End Property

    Private Shared Sub SelectedTablePropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      ' The callback is registered with ColumnSettingsView as owner type, so the sender is this
      ' view and the cast holds.
      Dim obj As ColumnSettingsView = sender
      obj.SelectedTable_Changed(sender, e)
    End Sub

    ''' <summary>
    ''' Zugriffseigenschaft zur Neustellung der Daten
    ''' </summary>
    Public Shadows Property HasModify As Boolean
      Get
        Return GetValue(HasModifyProperty)
      End Get
      Set(value As Boolean)
        SetValue(HasModifyProperty, value)
      End Set
    End Property

    Private Shared Sub HasModifyPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      Dim obj As ColumnSettingsView = sender
      obj.HasModify_Changed(sender, e)
    End Sub

    Public Shadows Property IsReadonlyControl As Boolean
      Get
        Return GetValue(IsReadonlyControlProperty)
      End Get
      Set(value As Boolean)
        SetValue(IsReadonlyControlProperty, value)
      End Set
    End Property

    Private Shared Sub IsReadonlyControlPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      Dim obj As ColumnSettingsView = sender
      obj.IsReadonlyControl_Changed(sender, e)
    End Sub

    Public ReadOnly Property ViewModel As ColumnSettingsVM
      Get
        ' The first read creates the instance and attaches the CancelEdit handler; later reads
        ' return the same object, so the handler is attached only once.
        If _viewmodel.IsNull Then
          _viewmodel = New ColumnSettingsVM
          AddHandler _viewmodel.CancelEdit, AddressOf ViewModel_CancelEdit
        End If
        Return _viewmodel
      End Get
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Reads the property rather than e.NewValue; both agree here because the callback runs after
    ''' the new value is stored.
    ''' </summary>
    Private Sub SelectedTable_Changed(sender As Object, dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
      Me.ViewModel.SelectedTable = SelectedTable
    End Sub

    Private Sub IsReadonlyControl_Changed(sender As Object, dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
      Me.ViewModel.IsReadonlyControl = IsReadonlyControl
    End Sub

    Private Sub HasModify_Changed(sender As Object, dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
      Me.ViewModel.HasModify = HasModify
    End Sub

    ''' <summary>
    ''' Raised by the view model so it can discard an in-progress edit on the cntCols element
    ''' without holding a reference to the view.
    ''' </summary>
    Private Sub ViewModel_CancelEdit()
      cntCols.CancelEdit()
    End Sub

#End Region 'Methods

  End Class
End Namespace
