' Hosts a macro grid whose view model is picked by the MacroType dependency property: each change
' builds a type-specific view model, copies over only the read-only flag, and makes it the
' DataContext. The write-only setters push values straight into whichever view model is current,
' so values set before MacroType changes, other than read-only state, are lost when it is
' replaced. Grid events send selection state back to the view model: whether adding, copying and
' deleting are allowed, the selected macros and the previous macro. View model events make the
' grid select, scroll to and start editing newly inserted macros, and copy the view model's Count
' to the control.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports CynoDor.Gis.Dialog
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.Management.Client.TreeComboBox
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData

Namespace Manager
Partial Public Class MacroManagerControl
    Inherits BaseManagerControl

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on ViewmodelPropertyChanged is rewired to each
    ''' instance the field is set to.
    ''' </summary>
    Private WithEvents _viewmodel As ManagerMacroBaseControlVM

    Private Property ViewModel As ManagerMacroBaseControlVM
        Get
            ' Creates a base view model on first read, so forwarded settings always have a target;
            ' only the setter below makes an instance the DataContext.
            If _viewmodel.IsNull Then _viewmodel = New ManagerMacroBaseControlVM With {.Owner = Me}
            Return _viewmodel
        End Get
        Set
            ' Setting the owner, subscribing to inserts and rebinding DataContext together switch
            ' the XAML bindings over to the new instance.
            _viewmodel = Value
            _viewmodel.Owner = Me
            AddHandler _viewmodel.NewMacroInserted, AddressOf ViewModel_NewMacroInserted
            DataContext = Value
        End Set
    End Property

    Public Property MacroType As MacroTypeEnum
        Get
            Return GetValue(MacroTypeProperty)
        End Get
        Set(value As MacroTypeEnum)
            SetValue(MacroTypeProperty, value)
        End Set
    End Property

    Public Property AccessRightsVisibility As Visibility
        Get
            Return GetValue(AccessRightsVisibilityProperty)
        End Get
        Set(value As Visibility)
            SetValue(AccessRightsVisibilityProperty, value)
        End Set
    End Property

    Public Property GridMargin As Thickness
        Get
            ' The registration supplies no typed default, so a stored Nothing is turned into an
            ' empty Thickness.
            Dim obj As Object = GetValue(GridMarginProperty)
            If obj Is Nothing Then
                Return New Thickness
            Else
                Return obj
            End If
        End Get
        Set(value As Thickness)
            SetValue(GridMarginProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to the current view model; a later MacroType change replaces that instance and
    ''' drops this value.
    ''' </summary>
    Public Overrides WriteOnly Property ContextType As ContextType
        Set
            ViewModel.ContextType = Value
        End Set
    End Property

    Public Overrides WriteOnly Property Groups As List(Of Group)
        Set(value As List(Of Group))
            ViewModel.Groups = value
        End Set
    End Property

    Public Overrides WriteOnly Property IsReadonlyControl As Boolean
        Set(value As Boolean)
            ViewModel.IsReadonlyControl = value
        End Set
    End Property

    Public WriteOnly Property User As User
        Set(value As User)
            ViewModel.User = value
        End Set
    End Property

    Public WriteOnly Property Argument As String
        Set(value As String)
            ViewModel.Argument = value
        End Set
    End Property

    ''' <summary>
    ''' Raised by the view model after it adds a macro, and also called from AddingNewItem.
    ''' UpdateLayout lets the grid create the new row first, so selecting, scrolling and setting the
    ''' current cell can find it. The current cell goes to the second column, and editing starts
    ''' there unless the view model reports a deleted macro.
    ''' </summary>
    Private Sub ViewModel_NewMacroInserted(newMacro As MacroVM)
        Try
            macroGrid.UpdateLayout()
            macroGrid.SelectedItem = newMacro
            If macroGrid.SelectedItem IsNot Nothing Then
                macroGrid.ScrollIntoView(macroGrid.SelectedItem)
                macroGrid.CurrentCell = New DataGridCellInfo(macroGrid.SelectedItem, macroGrid.Columns(1))
            End If
            If Not ViewModel.IsMacroDeleted Then
                macroGrid.BeginEdit()
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Binds two-way by default and updates the source as soon as the property changes; every
    ''' change replaces the view model through OnMacroTypeChanged.
    ''' </summary>
    Public Shared ReadOnly MacroTypeProperty As DependencyProperty = DependencyProperty.Register("MacroType", GetType(MacroTypeEnum),
        GetType(MacroManagerControl), New FrameworkPropertyMetadata(MacroTypeEnum.None, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
        AddressOf OnMacroTypeChanged, Nothing, True, UpdateSourceTrigger.PropertyChanged))

    Public Shared ReadOnly AccessRightsVisibilityProperty As DependencyProperty = DependencyProperty.Register("AccessRightsVisibility",
        GetType(Visibility), GetType(MacroManagerControl))

    Public Shared ReadOnly GridMarginProperty As DependencyProperty = DependencyProperty.Register("GridMargin", GetType(Thickness),
        GetType(MacroManagerControl), New FrameworkPropertyMetadata(Nothing))

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads the read-only flag from the old view model before replacing it, because the new
    ''' instance starts with its own default. The getter creates a base view model first if none
    ''' exists. An unknown type, including None, throws ArgumentOutOfRangeException. The catch shows
    ''' it as a message and the previous view model stays in place.
    ''' </summary>
    Private Shared Sub OnMacroTypeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Try
            Dim cont = TryCast(d, MacroManagerControl)
            If cont Is Nothing Then
                Return
            End If

            Dim isReadonlyControl As Boolean = cont.ViewModel.IsReadonlyControl

            Select Case cont.MacroType
                Case MacroTypeEnum.Text
                    cont.ViewModel = New ManagerMacroTextControlVM()
                Case MacroTypeEnum.Theme
                    cont.ViewModel = New ManagerMacroThemeControlVM()
                Case MacroTypeEnum.NamedView
                    cont.ViewModel = New ManagerMacroNamedViewControlVM()
                Case MacroTypeEnum.MultiSql
                    cont.ViewModel = New ManagerMacroMultiSqlControlVM()
                Case MacroTypeEnum.StyleTable
                    cont.ViewModel = New ManagerMacroStyleControlVM()
                Case MacroTypeEnum.MultiEditor
                    cont.ViewModel = New ManagerMacroMultiEditorControlVM()
                Case MacroTypeEnum.SearchEditor
                    cont.ViewModel = New ManagerMacroSearchControlVM()
                Case MacroTypeEnum.WindowEditor
                    cont.ViewModel = New ManagerMacroWindowControlVM()
                Case Else
                    Throw New ArgumentOutOfRangeException()
            End Select

            cont.ViewModel.IsReadonlyControl = isReadonlyControl

        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the view model's Count to the base control's Count; all other property names are
    ''' ignored.
    ''' </summary>
    Private Sub ViewmodelPropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _viewmodel.PropertyChanged
        Try
            Select Case e.PropertyName
                Case "Count"
                    Count = ViewModel.Count
                Case Else
            End Select
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Public Overrides Sub Refresh()
        ViewModel.Refresh()
    End Sub

    Public Overrides Sub RefreshAsync()
        ViewModel.RefreshAsync()
    End Sub

    Private Sub MacroGridKeydown(sender As Object, e As KeyEventArgs) Handles macroGrid.PreviewKeyDown
        Try
            If Not ViewModel.IsReadonlyControl Then
                ' The exact-type checks keep Delete typed inside a ComboBox or TextBox editor for
                ' the text, but controls derived from those types are not excluded. Marking the
                ' key handled stops the DataGrid from processing Delete itself.
                If e.Key = Key.Delete AndAlso e.OriginalSource.GetType IsNot GetType(ComboBox) AndAlso Not e.OriginalSource.GetType Is GetType(TextBox) Then
                    ViewModel.ExecuteDeleteCommand()
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Focus moving to another element inside the grid is ignored. When focus leaves the grid from
    ''' a cell, the row edit is committed and any remaining edit cancelled, unless the cell holds
    ''' the group combo box, which is left in edit mode.
    ''' </summary>
    Private Sub MacroGridPreviewLostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles macroGrid.PreviewLostKeyboardFocus
        If macroGrid.IsAncestorOf(e.NewFocus) Then Return
        Dim cell = TryCast(e.OriginalSource, DataGridCell)
        If cell.IsNull Then Return
        If Not IsGroupComboboxColumn(cell) Then
            macroGrid.CommitEdit(DataGridEditingUnit.Row, True)
            macroGrid.CancelEdit()
        End If
    End Sub

    ''' <summary>
    ''' Walks up the visual tree to the cell's DataGridRow, gets the column's ContentPresenter for
    ''' that row, and looks up GroupComboBox in its template. An InvalidOperationException is
    ''' ignored and other errors are logged; in both cases the result is False.
    ''' </summary>
    Private Function IsGroupComboboxColumn(cell As DataGridCell) As Boolean
        Try
            Dim row As DependencyObject = VisualTreeHelper.GetParent(cell)
            While row.IsNotNull AndAlso Not TypeOf row Is DataGridRow
                row = VisualTreeHelper.GetParent(row)
            End While
            Dim cc = TryCast(cell.Column.GetCellContent(CType(row, DataGridRow)), ContentPresenter)
            Return cc.IsNotNull AndAlso TryCast(cc.ContentTemplate.FindName("GroupComboBox", cc), GroupComboBox).IsNotNull
        Catch ex As InvalidOperationException
        Catch ex As Exception
            ApplicationInfo.GetInfo.Protocol.Write(ex)
        End Try
        Return False
    End Function

    Private Sub MacroGridSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles macroGrid.SelectionChanged

        ' While loaded, each newly selected item is scrolled into view after a layout pass.
        If IsLoaded Then
            macroGrid.UpdateLayout()
            For Each obj In e.AddedItems
                macroGrid.UpdateLayout()
                macroGrid.ScrollIntoView(obj)
            Next
        End If

        If macroGrid.SelectedItems.Count > 1 Then
            ViewModel.CanAdd = False
            ViewModel.CanCopy = False
            ViewModel.CanDelete = True
            Dim select_item As New List(Of MacroVM)
            For Each x As Object In macroGrid.SelectedItems
                Dim vm As MacroVM = CType(x, MacroVM)
                select_item.Add(vm)
            Next
            ViewModel.SelectedMacros = select_item

            ' Index of the topmost selected row, e.g. rows 3 and 5 selected gives 3 and a preview
            ' index of 2. FirstOrDefault gives 0 when nothing is selected, so an empty selection
            ' and row 0 both lead to preview index 0.
            Dim selectedIndex As Integer = (From s In ListExtensions.Cast(Of Object)(macroGrid.SelectedItems) Order By macroGrid.Items.IndexOf(s) Select macroGrid.Items.IndexOf(s)).FirstOrDefault()

            Dim previewIndex As Integer

            If selectedIndex > 0 Then
                previewIndex = (selectedIndex - 1)
            Else
                previewIndex = 0
            End If

            If previewIndex >= 0 Then
                ' ContainerFromIndex returns Nothing for rows that have no generated container,
                ' and in that case no previous macro is recorded on the multi-select path.
                Dim row As DataGridRow = CType(macroGrid.ItemContainerGenerator.ContainerFromIndex(previewIndex), DataGridRow)
                If row IsNot Nothing Then
                    ViewModel.PreviousSelectedMacro = CType(row.Item, MacroVM)
                End If
            End If

        Else
            ViewModel.CanAdd = True
            ' Copy needs exactly one selected row; add and delete stay enabled.
            ViewModel.CanCopy = If(macroGrid.SelectedIndex = -1, False, True)
            ViewModel.CanDelete = True
            ViewModel.SelectedMacros = Nothing
            Dim selectedIndex As Integer = (From s In ListExtensions.Cast(Of Object)(macroGrid.SelectedItems) Order By macroGrid.Items.IndexOf(s) Select macroGrid.Items.IndexOf(s)).FirstOrDefault()

            Dim previewIndex As Integer

            If selectedIndex > 0 Then
                previewIndex = (selectedIndex - 1)
            Else
                previewIndex = 0
            End If

            ' Here the index is also checked against the item count, so an empty grid records
            ' nothing. Without a row container the item itself is used, and a Nothing item ends
            ' the handler.
            If previewIndex >= 0 AndAlso previewIndex < macroGrid.Items.Count Then
                Dim row As DataGridRow = CType(macroGrid.ItemContainerGenerator.ContainerFromIndex(previewIndex), DataGridRow)
                If row IsNot Nothing Then
                    ViewModel.PreviousSelectedMacro = CType(row.Item, MacroVM)
                Else
                    Dim item As Object = macroGrid.Items(previewIndex)
                    If item Is Nothing Then Return
                    ViewModel.PreviousSelectedMacro = CType(item, MacroVM)
                End If
            End If
        End If
    End Sub

    Private Sub MacroGrid_UnloadingRow(sender As Object, e As DataGridRowEventArgs) Handles macroGrid.UnloadingRow
        ' Drops any open edit whenever a row container is unloaded.
        macroGrid.CancelEdit()
    End Sub

    Private Sub MacroGrid_AddingNewItem(sender As Object, e As AddingNewItemEventArgs) Handles macroGrid.AddingNewItem
        Try
            ' Selects and begins editing the view model's current macro when the grid starts
            ' adding an item; nothing happens if no macro is selected.
            If ViewModel.SelectedMacro.IsNotNull Then
                ViewModel_NewMacroInserted(ViewModel.SelectedMacro)
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub Group_Changed(groupItem As GroupTreeViewItem)
        Try
            ' The empty placeholder entry clears the group to Nothing. With no selected macro the
            ' assignment throws, and the error is shown as a message.
            If groupItem.IsEmptyItem
                ViewModel.SelectedMacro.GroupItem = Nothing
            Else
                ViewModel.SelectedMacro.GroupItem = groupItem
            End If
            Return
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub
End Class
End Namespace
