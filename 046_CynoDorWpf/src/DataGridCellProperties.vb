' Attached properties that change how left clicks and loading behave inside a WPF DataGrid.
' SingleClickToSelect makes the first press on a cell focus it and select it, or select its row
' when the grid selects whole rows. SingleClickToEdit does the same for a cell and also starts
' editing in full-row mode. On a TextBox it focuses the box with the caret at the end once it
' loads, and on a ComboBox it opens the drop-down. Each changed-callback adds its handler when the
' value turns True and removes it when it turns False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
''' <summary>
''' capture the PreviewMouseLeftButtonDown event for a DataGridCell,
'''   select the cell. A DataGridCell should not get into 'editmode'
'''   until we click on the cell a second time. Yeah!
''' </summary>
Public Class DataGridCellProperties
    ''' <summary>
    ''' The default is False, so no handler exists until an element sets the property True.
    ''' </summary>
    Public Shared ReadOnly SingleClickToSelectProperty As _
    DependencyProperty = DependencyProperty.RegisterAttached("SingleClickToSelect", GetType(Boolean), GetType(DataGridCellProperties), _
    New PropertyMetadata(False, AddressOf OnSingleClickToSelectPropertyChanged))

    <AttachedPropertyBrowsableForChildren(IncludeDescendants:=False), _
    AttachedPropertyBrowsableForType(GetType(DataGridCell))>
    Public Shared Function GetSingleClickToSelect(ByVal obj As DataGridCell) As Boolean
        Return CBool(obj.GetValue(SingleClickToSelectProperty))
    End Function

    Public Shared Sub SetSingleClickToSelect(ByVal obj As DataGridCell, ByVal value As Boolean)
        obj.SetValue(SingleClickToSelectProperty, value)
    End Sub

    ''' <summary>
    ''' Accepts any UIElement, not only cells. The callback fires only when the value really
    ''' changes, so setting True twice still leaves a single handler attached.
    ''' </summary>
    Private Shared Sub OnSingleClickToSelectPropertyChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim element = TryCast(obj, UIElement)
        If element IsNot Nothing Then
            If CBool(e.NewValue) Then
                AddHandler element.PreviewMouseLeftButtonDown, AddressOf OnPreviewMouseLeftButtonDownSelectCell
            Else
                RemoveHandler element.PreviewMouseLeftButtonDown, AddressOf OnPreviewMouseLeftButtonDownSelectCell
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs in the tunnelling preview phase, before the cell's own handling. Cells already editing
    ''' and read-only cells are skipped. The event is never marked handled, so the grid's normal
    ''' click processing still follows.
    ''' </summary>
    Private Shared Sub OnPreviewMouseLeftButtonDownSelectCell(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim cell As DataGridCell = TryCast(sender, DataGridCell)
        If Not cell.IsNull Then
            If cell IsNot Nothing AndAlso Not cell.IsEditing AndAlso Not cell.IsReadOnly Then
                If Not cell.IsFocused Then
                    cell.Focus()
                End If

                ' The grid's SelectionUnit picks the target. In Cell or CellOrRowHeader mode the
                ' cell itself is selected; in FullRow mode the containing DataGridRow is.
                Dim grid As DataGrid = FindVisualParent(Of DataGrid)(cell)
                If grid IsNot Nothing Then
                    If grid.SelectionUnit <> DataGridSelectionUnit.FullRow Then
                        If Not cell.IsSelected Then
                            cell.IsSelected = True
                        End If
                    Else
                        Dim row As DataGridRow = FindVisualParent(Of DataGridRow)(cell)
                        If row IsNot Nothing AndAlso Not row.IsSelected Then
                            row.IsSelected = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Typed on DependencyObject so it can sit on a TextBox, ComboBox or DataGridCell; the callback
    ''' chooses the behaviour from the runtime type.
    ''' </summary>
    Public Shared ReadOnly SingleClickToEditProperty As DependencyProperty = DependencyProperty.RegisterAttached("SingleClickToEdit", GetType(Boolean), GetType(DataGridCellProperties), _
        New PropertyMetadata(False, AddressOf OnSingleClickToEditPropertyChanged))

    <AttachedPropertyBrowsableForChildren(IncludeDescendants:=False), _
    AttachedPropertyBrowsableForType(GetType(TextBox)), _
    AttachedPropertyBrowsableForType(GetType(ComboBox)), _
    AttachedPropertyBrowsableForType(GetType(DataGridCell))>
    Public Shared Function GetSingleClickToEdit(ByVal obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(SingleClickToEditProperty))
    End Function

    Public Shared Sub SetSingleClickToEdit(ByVal obj As DependencyObject, ByVal value As Boolean)
        obj.SetValue(SingleClickToEditProperty, value)
    End Sub

    ''' <summary>
    ''' Each branch accepts the exact type or a subclass of it, and any other type is ignored. The
    ''' editors hook Loaded, so their action runs when the control enters the tree.
    ''' </summary>
    Private Shared Sub OnSingleClickToEditPropertyChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' attaching to a textbox
        If obj.GetType() Is GetType(TextBox) OrElse obj.GetType().IsSubclassOf(GetType(TextBox)) Then
            Dim tb As TextBox = DirectCast(obj, TextBox)
            If CBool(e.NewValue) Then
                AddHandler tb.Loaded, AddressOf TextboxLoaded
            Else
                RemoveHandler tb.Loaded, AddressOf TextboxLoaded
            End If
        ElseIf obj.GetType() Is GetType(ComboBox) OrElse obj.GetType().IsSubclassOf(GetType(ComboBox)) Then
            ' attaching to a combobox
            Dim cb As ComboBox = DirectCast(obj, ComboBox)
            If CBool(e.NewValue) Then
                AddHandler cb.Loaded, AddressOf ComboBoxLoaded
            Else
                RemoveHandler cb.Loaded, AddressOf ComboBoxLoaded
            End If
        ElseIf obj.GetType() Is GetType(DataGridCell) OrElse obj.GetType().IsSubclassOf(GetType(DataGridCell)) Then
            ' attaching to a datagridcell
            Dim cell As DataGridCell = DirectCast(obj, DataGridCell)
            If CBool(e.NewValue) Then
                AddHandler cell.PreviewMouseLeftButtonDown, AddressOf DataGridCellPreviewMouseLeftButtonDown
            Else
                RemoveHandler cell.PreviewMouseLeftButtonDown, AddressOf DataGridCellPreviewMouseLeftButtonDown
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts the caret after the last character, so typing continues at the end. For example, text
    ''' of length 5 gives CaretIndex 5.
    ''' </summary>
    Private Shared Sub TextboxLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim tb As TextBox = TryCast(sender, TextBox)
        tb.Focus()
        tb.CaretIndex = tb.Text.Length
    End Sub

    ''' <summary>
    ''' Opens the list as soon as the combo box loads, so the choices show without another click.
    ''' </summary>
    Private Shared Sub ComboBoxLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        cb.IsDropDownOpen = True
    End Sub

    ''' <summary>
    ''' Follows the same steps as the select-only handler, with one addition in FullRow mode: after
    ''' the row is selected, the cell goes straight into edit mode.
    ''' </summary>
    Private Shared Sub DataGridCellPreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim cell As DataGridCell = TryCast(sender, DataGridCell)
        If cell IsNot Nothing AndAlso Not cell.IsEditing AndAlso Not cell.IsReadOnly Then
            If Not cell.IsFocused Then
                cell.Focus()
            End If

            Dim grid As DataGrid = FindVisualParent(Of DataGrid)(cell)
            If grid IsNot Nothing Then
                ' In Cell or CellOrRowHeader mode this handler only selects the cell; editing is
                ' not started here.
                If grid.SelectionUnit <> DataGridSelectionUnit.FullRow Then
                    If Not cell.IsSelected Then
                        cell.IsSelected = True
                    End If
                Else
                    Dim row As DataGridRow = FindVisualParent(Of DataGridRow)(cell)
                    If row IsNot Nothing AndAlso Not row.IsSelected Then
                        row.IsSelected = True
                    End If
                    cell.IsEditing = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts with the element itself, so a matching element passed in is returned as it is. The
    ''' walk then climbs through VisualTreeHelper.GetParent and returns Nothing at the root or at a
    ''' parent that is not a UIElement.
    ''' </summary>
    Private Shared Function FindVisualParent(Of T As UIElement)(ByVal element As UIElement) As T
        Dim parent As UIElement = element
        While parent IsNot Nothing
            Dim correctlyTyped As T = TryCast(parent, T)
            If correctlyTyped IsNot Nothing Then
                Return correctlyTyped
            End If

            parent = TryCast(VisualTreeHelper.GetParent(parent), UIElement)
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first search over visual children. Each child is tested before its own subtree, the
    ''' first match in that order wins, and Nothing comes back when there is no match.
    ''' </summary>
    Private Shared Function FindVisualChild(Of T As DependencyObject)(ByVal obj As DependencyObject) As T
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(obj) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(obj, i)
            If child IsNot Nothing AndAlso TypeOf child Is T Then
                Return DirectCast(child, T)
            Else
                Dim childOfChild As T = FindVisualChild(Of T)(child)
                If childOfChild IsNot Nothing Then
                    Return childOfChild
                End If
            End If
        Next
        Return Nothing
    End Function
End Class
