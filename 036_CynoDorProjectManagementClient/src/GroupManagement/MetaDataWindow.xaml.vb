' Dialog that adds a metadata entry to a data object, or edits an existing entry when opened
' through the four-argument constructor. Both constructors set the DataContext to a lazily created
' view model and pass it the metadata table type and the data object. The edit constructor also
' passes the selected item, shows the category and supplies its value. OK runs the view model's
' add or edit command depending on IsEdit and closes with DialogResult True, while Close returns
' False. Each change to the key text refreshes the view model's values.
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports System.Windows
Imports System.Windows.Controls

Namespace GroupManagement

''' <summary>
''' Represents metadatawindow
''' </summary>
Public Class MetaDataWindow

    ''' <summary>
    ''' Only the edit constructor sets this flag, so a window built with the two-argument
    ''' constructor stays in add mode.
    ''' </summary>
    Private _isedit As Boolean
    Private _viewModel As ViewModel.MetaDataWindowVM

    ''' <summary>
    ''' Initializes a new instance of the <see cref="MetaDataWindow"/> class.
    ''' </summary>
    ''' <param name="metatype">The metatype.</param>
    Public Sub New(metatype As ManagementData.MetaDataTable, dob As Object)
        Try

            InitializeComponent()
            Me.DataContext = Me.ViewModel
            Me.ViewModel.Type = metatype
            Me.ViewModel.DataObjekt = dob
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="MetaDataWindow"/> class.
    ''' </summary>
    ''' <param name="metatype">The metatype.</param>
    ''' <param name="dob">The dob.</param>
    ''' <param name="selmetadataitem">The selected Metadataitem.</param>
    ''' <param name="catvalue">The catvalue.</param>
    Public Sub New(metatype As ManagementData.MetaDataTable, dob As Object, selmetadataitem As Object, catvalue As String)
        Try
            InitializeComponent()
            Me.DataContext = Me.ViewModel
            Me.ViewModel.Type = metatype
            Me.ViewModel.DataObjekt = dob
            ' Setting the dependency property raises TypePropertyChanged, which writes the same
            ' type into the view model again as an integer.
            Me.Type = metatype
            Me.ViewModel.SelectedMetaDataItem = selmetadataitem
            ' SelectedMetadataItem forwards to the view model, so this repeats the assignment made
            ' just above it.
            Me.SelectedMetadataItem = selmetadataitem
            Me.IsEdit = True
            Me.ViewModel.IsEdit = True
            Me.ViewModel.CategoryVisibility = Visibility.Visible
            Me.ViewModel.CategoryValue = catvalue
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets or sets a value indicating whether this instance is edit.
    ''' </summary>
    ''' <value><c>true</c> if this instance is edit; otherwise, <c>false</c>.</value>
    Private Property IsEdit As Boolean
        Get
            Return _isedit
        End Get
        Set(value As Boolean)
            _isedit = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected metadataitem.
    ''' </summary>
    ''' <value>The selected metadataitem.</value>
    Public Property SelectedMetadataItem As Object
        Get
            Return Me.ViewModel.SelectedMetaDataItem
        End Get
        Set(value As Object)
            Me.ViewModel.SelectedMetaDataItem = value
        End Set
    End Property

    ''' <summary>
    ''' The changed callback keeps the view model's Type in step whenever this dependency property
    ''' is set, from code or from a binding.
    ''' </summary>
    Public Shared ReadOnly TypeProperty As DependencyProperty =
        DependencyProperty.Register("Type", GetType(ManagementData.MetaDataTable), GetType(MetaDataWindow), New PropertyMetadata(CType(6, ManagementData.MetaDataTable), AddressOf TypePropertyChanged))

    Public Property Type As ManagementData.MetaDataTable
        Get
            Return GetValue(TypeProperty)
        End Get
        Set(value As ManagementData.MetaDataTable)
            SetValue(TypeProperty, value)
        End Set
    End Property

    Private Shared Sub TypePropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim c = CType(sender, MetaDataWindow)
        c.ViewModel.Type = CInt(e.NewValue)
    End Sub

    ''' <summary>
    ''' Gets the view model.
    ''' </summary>
    ''' <value>The view model.</value>
    Public ReadOnly Property ViewModel As ViewModel.MetaDataWindowVM
        Get
            If _viewModel Is Nothing Then
                ' The view model is given the AutoCompleteCombo control and the IsEdit value as
                ' they stand at this first access, and later reads return the same instance.
                _viewModel = New ViewModel.MetaDataWindowVM(Me.AutoCompleteCombo, IsEdit)
            End If
            Return _viewModel
        End Get
    End Property

    Private Sub btnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        Try
            ' If either command throws, the error is shown and DialogResult stays unset, so the
            ' dialog remains open.
            If Not IsEdit Then
                Me.ViewModel.ExecuteAddMetaDataCommand()
            Else
                Me.ViewModel.ExecuteEditMetaDataCommand(Me.SelectedMetadataItem)
            End If
            Me.DialogResult = True
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Try
            Me.DialogResult = False
            Me.Close()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub AutotTextBox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles AutotTextBox.TextChanged
        ' In add mode the key follows the typed text. In edit mode the typed text is ignored and
        ' the key is read from the selected item, cast according to Type. If Type matches none of
        ' the four cases, the key keeps its previous value.
        If Not IsEdit Then
            Me.ViewModel.MetaDataKeyName = TryCast(sender, TextBox).Text
        Else
            Select Case Me.Type
                Case CynoDor.Project.ManagementData.MetaDataTable.GroupFolder
                    Me.ViewModel.MetaDataKeyName = CType(SelectedMetadataItem, ManagementData.GroupFolderMetaData).Key
                Case CynoDor.Project.ManagementData.MetaDataTable.Group
                    Me.ViewModel.MetaDataKeyName = CType(SelectedMetadataItem, ManagementData.GroupMetaData).Key
                Case CynoDor.Project.ManagementData.MetaDataTable.Table
                    Me.ViewModel.MetaDataKeyName = CType(SelectedMetadataItem, ManagementData.TableMetaData).Key
                Case CynoDor.Project.ManagementData.MetaDataTable.DataSourceGroup
                    Me.ViewModel.MetaDataKeyName = CType(SelectedMetadataItem, ManagementData.TableMetaData).Key
            End Select
        End If
        Me.ViewModel.RefreshValues()
        ' When the view model hides the category, the label and text box are also collapsed to
        ' zero height so they take no space in the layout.
        If Me.ViewModel.CategoryVisibility = Visibility.Hidden Then
            lblCategory.Height = 0
            TxtCategory.Height = 0
        End If
    End Sub

    Private Sub AutoCompleteCombo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles AutoCompleteCombo.SelectionChanged
        ' Picking a combo entry refreshes the values without changing MetaDataKeyName.
        Me.ViewModel.RefreshValues()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        ' When the window loads, keyboard focus moves to the next focusable element in tab order.
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

End Class
End Namespace
