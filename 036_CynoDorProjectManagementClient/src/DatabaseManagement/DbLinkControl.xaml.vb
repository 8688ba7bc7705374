' WPF user controls for editing a database link, one per backend plus a general one, which differ
' only in the view model they create. Each control's dependency properties have change callbacks
' that copy the new value into that view model. The base class's ViewModel getter creates the view
' model lazily by calling the subclass's SetViewModel. It also wires the view model's
' DatabaseCreated event so the control re-raises it. Each constructor runs InitializeComponent
' first and then binds the named grid to ViewModel, which forces the view model into existence
' before any callback can fire.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Contracts.Management
Imports CynoDor.Contracts.Gis
Imports System.ComponentModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Namespace DatabaseManagement
    Public Class DbLinkControlPostgres
        Inherits DbLinkControlBase

        ''' <summary>
        ''' InitializeComponent must run first because it creates UserControlGrid. Reading ViewModel
        ''' afterwards creates the PostgreSQL view model through SetViewModel and makes it the
        ''' grid's binding source.
        ''' </summary>
        Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            UserControlGrid.DataContext = ViewModel
        End Sub

        ''' <summary>
        ''' Only the base ViewModel getter calls this, and only while _viewModel is Nothing. The
        ''' getter attaches a handler to _viewModel right after this call, so the override has to
        ''' assign the field.
        ''' </summary>
        Protected Overrides Sub SetViewModel()
            _viewModel = New DbLinkControlVMPostgres
        End Sub
    End Class
    ''' <summary>
    ''' General link control that, besides the shared properties, accepts a link source, an OK
    ''' command and a preselected table type, all forwarded to a DbLinkControlVM.
    ''' </summary>
    Public Class DbLinkControl : Inherits DbLinkControlBase


        Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            UserControlGrid.DataContext = ViewModel
        End Sub

        Public Property DbLink As IDbLinkSource
            Get
                Return GetValue(DbLinkProperty)
            End Get
            Set(value As IDbLinkSource)
                SetValue(DbLinkProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' The default is Nothing, and WPF does not call the change callback for the default value.
        ''' The view model therefore only receives a link once a value is actually set.
        ''' </summary>
        Public Shared ReadOnly DbLinkProperty As DependencyProperty = _
                      DependencyProperty.Register("DbLink", _
                            GetType(IDbLinkSource), GetType(DbLinkControl), _
                               New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf DbLinkPropertyChanged)))


        ''' <summary>
        ''' The static callback casts the sender back to the control and hands over to the instance
        ''' method, which can reach the view model.
        ''' </summary>
        Private Shared Sub DbLinkPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControl = CType(sender, DbLinkControl)
            ctrl.DbLink_Changed(sender, e)
        End Sub

        Public Property OkCommand As System.Windows.Input.ICommand
            Get
                Return GetValue(OkCommandProperty)
            End Get
            Set(value As System.Windows.Input.ICommand)
                SetValue(OkCommandProperty, value)
            End Set
        End Property

        Public Shared ReadOnly OkCommandProperty As DependencyProperty = _
                      DependencyProperty.Register("OkCommand", _
                            GetType(System.Windows.Input.ICommand), GetType(DbLinkControl), _
                               New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OkCommandPropertyChanged)))


        Private Shared Sub OkCommandPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControl = CType(sender, DbLinkControl)
            ctrl.OkCommand_Changed(sender, e)
        End Sub

        ''' <summary>
        ''' The stored enum is unboxed with CInt and widened back to IGis.TableType, which works
        ''' because the enum has an integer underlying type.
        ''' </summary>
        Public Property PreselectedDbType As IGis.TableType
            Get
                Return CInt(GetValue(PreselectedDbTypeProperty))
            End Get
            Set(value As IGis.TableType)
                SetValue(PreselectedDbTypeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' The default is PostGre, but the callback does not run for the default.
        ''' SetSelectedIndexByTableType is therefore only called when a different type is assigned,
        ''' and until then the view model keeps its own initial selection.
        ''' </summary>
        Public Shared ReadOnly PreselectedDbTypeProperty As DependencyProperty = _
                      DependencyProperty.Register("PreselectedDbType", _
                            GetType(IGis.TableType), GetType(DbLinkControl), _
                               New PropertyMetadata(IGis.TableType.PostGre, New PropertyChangedCallback(AddressOf PreselectedDbTypePropertyChanged)))


        Private Shared Sub PreselectedDbTypePropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControl = CType(sender, DbLinkControl)
            ctrl.PreselectedDbType_Changed(sender, e)
        End Sub

        ''' <summary>
        ''' This gives the general control a DbLinkControlVM, the type that the casts in the three
        ''' forwarding handlers below depend on.
        ''' </summary>
        Protected Overrides Sub SetViewModel()
            _viewModel = New DbLinkControlVM
        End Sub

        ''' <summary>
        ''' Hands the new link source to the view model. ViewModel is read through the lazy getter,
        ''' so this also works if the view model has not been created yet.
        ''' </summary>
        Private Sub DbLink_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            CType(ViewModel, DbLinkControlVM).DbLink = DbLink
        End Sub

        Private Sub OkCommand_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            CType(ViewModel, DbLinkControlVM).OkCommand = OkCommand
        End Sub

        Private Sub PreselectedDbType_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            ' The table type is not stored as a value. It is turned into a selected index in the
            ' view model.
            CType(ViewModel, DbLinkControlVM).SetSelectedIndexByTableType(PreselectedDbType)
        End Sub
    End Class


    ''' <summary>
    ''' Shared base for all link controls. It holds the dependency properties every backend uses and
    ''' the view model those properties feed into.
    ''' </summary>
    Public MustInherit Class DbLinkControlBase : Inherits UserControl

        ''' <summary>
        ''' Forwarded from the view model's DatabaseCreated event, so a hosting window can react
        ''' without knowing the view model.
        ''' </summary>
        Event DatabaseCreated As Action

        ''' <summary>
        ''' Each subclass assigns its own backend-specific view model to _viewModel here.
        ''' </summary>
        Protected MustOverride Sub SetViewModel()


        Public Property CheckType As CheckButtonMode
            Get
                ' Same CInt unboxing as for the table type. CheckButtonMode values are read back
                ' through their integer representation.
                Return CInt(GetValue(CheckTypeProperty))
            End Get
            Set(value As CheckButtonMode)
                SetValue(CheckTypeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' The default is CheckButtonMode.None. A binding that leaves the value at None never
        ''' triggers the callback, so the view model keeps its own CheckType.
        ''' </summary>
        Public Shared ReadOnly CheckTypeProperty As DependencyProperty = _
                      DependencyProperty.Register("CheckType", _
                            GetType(CheckButtonMode), GetType(DbLinkControlBase), _
                                New PropertyMetadata(CheckButtonMode.None, New PropertyChangedCallback(AddressOf CheckTypePropertyChanged)))


        Private Shared Sub CheckTypePropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControlBase = CType(sender, DbLinkControlBase)
            ctrl.CheckType_Changed(sender, e)
        End Sub



        Public Property DbLinkModel As DbLinkModelBase
            Get
                Return GetValue(DbLinkModelProperty)
            End Get
            Set(value As DbLinkModelBase)
                SetValue(DbLinkModelProperty, value)
            End Set
        End Property

        Public Shared ReadOnly DbLinkModelProperty As DependencyProperty = _
                      DependencyProperty.Register("DbLinkModel", _
                            GetType(DbLinkModelBase), GetType(DbLinkControlBase), _
                                New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf DbLinkModelPropertyChanged)))


        Private Shared Sub DbLinkModelPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControlBase = CType(sender, DbLinkControlBase)
            ctrl.DbLinkModel_Changed(sender, e)
        End Sub


        Public Property IsVisibleDescription As Boolean
            Get
                Return CBool(GetValue(IsVisibleDescriptionProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsVisibleDescriptionProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' The default is True, while the view model's value is only overwritten after the property
        ''' has changed at least once.
        ''' </summary>
        Public Shared ReadOnly IsVisibleDescriptionProperty As DependencyProperty = _
                      DependencyProperty.Register("IsVisibleDescription", _
                            GetType(Boolean), GetType(DbLinkControlBase), _
                                New PropertyMetadata(True, New PropertyChangedCallback(AddressOf IsVisibleDescriptionPropertyChanged)))


        Private Shared Sub IsVisibleDescriptionPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControlBase = CType(sender, DbLinkControlBase)
            ctrl.IsVisibleDescription_Changed(sender, e)
        End Sub


        Public Property CreateDb As Boolean
            Get
                Return CBool(GetValue(CreateDbProperty))
            End Get
            Set(value As Boolean)
                SetValue(CreateDbProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' The default is False, so the view model's CreateDb is only set when a binding or caller
        ''' changes the value.
        ''' </summary>
        Public Shared ReadOnly CreateDbProperty As DependencyProperty = _
                      DependencyProperty.Register("CreateDb", _
                            GetType(Boolean), GetType(DbLinkControlBase), _
                                New PropertyMetadata(False, New PropertyChangedCallback(AddressOf CreateDbPropertyChanged)))


        Private Shared Sub CreateDbPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControlBase = CType(sender, DbLinkControlBase)
            ctrl.CreateDb_Changed(sender, e)
        End Sub


        Public Property CreateDbCommand As System.Windows.Input.ICommand
            Get
                Return GetValue(CreateDbCommandProperty)
            End Get
            Set(value As System.Windows.Input.ICommand)
                SetValue(CreateDbCommandProperty, value)
            End Set
        End Property

        Public Shared ReadOnly CreateDbCommandProperty As DependencyProperty = _
                      DependencyProperty.Register("CreateDbCommand", _
                            GetType(System.Windows.Input.ICommand), GetType(DbLinkControlBase), _
                               New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf CreateDbCommandPropertyChanged)))


        Private Shared Sub CreateDbCommandPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ctrl As DbLinkControlBase = CType(sender, DbLinkControlBase)
            ctrl.CreateDbCommand_Changed(sender, e)
        End Sub


        ''' <summary>
        ''' Stays Nothing until ViewModel is first read, and is then filled by SetViewModel.
        ''' </summary>
        Protected WithEvents _viewModel As DbLinkControlVMBase
        Public ReadOnly Property ViewModel As DbLinkControlVMBase
            Get
                ' The handler is attached only inside this branch, so it is added exactly once,
                ' when the view model is created.
                If _viewModel.IsNull Then
                    SetViewModel()

                    AddHandler _viewModel.DatabaseCreated, AddressOf ViewModel_DatabaseCreated
                End If
                Return _viewModel
            End Get
        End Property

        ''' <summary>
        ''' This and the following handlers push each changed dependency property into the view
        ''' model. Data flows only from control to view model, never back.
        ''' </summary>
        Private Sub CheckType_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            ViewModel.CheckType = CheckType
        End Sub

        Private Sub DbLinkModel_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            ViewModel.DbLinkModel = DbLinkModel
        End Sub

        Private Sub IsVisibleDescription_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            ViewModel.IsVisibleDescription = IsVisibleDescription
        End Sub

        Private Sub CreateDb_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            ViewModel.CreateDb = CreateDb
        End Sub

        Private Sub CreateDbCommand_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
            ' The view model names this CreateCommand, while the control exposes it as
            ' CreateDbCommand.
            ViewModel.CreateCommand = CreateDbCommand
        End Sub


        ''' <summary>
        ''' Re-raises the view model's event under the control's own DatabaseCreated event.
        ''' </summary>
        Private Sub ViewModel_DatabaseCreated()
            RaiseEvent DatabaseCreated()
        End Sub

    End Class


    ''' <summary>
    ''' SQL Server variant. Besides its view model, it reloads the server and database name lists
    ''' when their drop-downs open.
    ''' </summary>
    Public Class DbLinkControlSqlServer : Inherits DbLinkControlBase

        Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            UserControlGrid.DataContext = ViewModel
        End Sub

        Protected Overrides Sub SetViewModel()
            _viewModel = New DbLinkControlVMSqlServer
        End Sub
        
        ''' <summary>
        ''' The database list is refreshed each time the drop-down opens, so it reflects the
        ''' currently entered server and credentials.
        ''' </summary>
        Private Sub CmbDatabaseNames_DropDownOpened(sender As Object, e As EventArgs) Handles CmbDatabaseNames.DropDownOpened
            CType(ViewModel, DbLinkControlVMSqlServer).RefreshDatabaseNames()
        End Sub

        ''' <summary>
        ''' Server names are likewise fetched when the drop-down opens, not when the control is
        ''' created.
        ''' </summary>
        Private Sub CmbServerNames_DropDownOpened(sender As Object, e As EventArgs) Handles CmbServerNames.DropDownOpened
            CType(ViewModel, DbLinkControlVMSqlServer).RefreshServerNames()
        End Sub
    End Class
    ''' <summary>
    ''' Oracle variant. It differs from the base only in the view model it creates.
    ''' </summary>
    Public Class DbLinkControlOracle : Inherits DbLinkControlBase

        Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            UserControlGrid.DataContext = ViewModel
        End Sub

        Protected Overrides Sub SetViewModel()
            _viewModel = New DbLinkControlVMOracle
        End Sub
        
    End Class

End Namespace
