Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Namespace Controls
''' <summary>A Class presenting functionality mainly to Datagrids.
''' </summary>
Public Class DataGridCellProperties

    ''' <summary>Enables the possibility to select a cell of a Grid with one click, if attached to a Grid.
    ''' Place: Grid in Window tag:
    ''' <Grid
    ''' controls:DataGridCellProperties.SingleClickToSelect="True"
    ''' <Grid
    ''' <DataGrid/>
    ''' </controls:DataGridCellProperties.SingleClickToSelect>
    ''' </Grid>
    ''' </GridCells becomes selected and focused with one click.
    ''' </summary>
    Public Shared ReadOnly SingleClickToSelectProperty As DependencyProperty =
    DependencyProperty.RegisterAttached("SingleClickToSelect",
    GetType(Boolean), GetType(DataGridCellProperties),
    New PropertyMetadata(False,
    New PropertyChangedCallback(
    AddressOf OnSingleClickToSelectPropertyChanged)))


    ''' <summary>Getter Method to get the SingleClickToSelectProperty. Usable to all DependencyObj and its subclasses.
    ''' </summary>
    ''' <param name="obj">object to which the property is attached</param>
    ''' <returns>Bool Value. True if attached.</returns>
    <AttachedPropertyBrowsableForChildren(IncludeDescendants:=False)>
    <AttachedPropertyBrowsableForType(GetType(DataGridCell))>
    Public Shared Function GetSingleClickToSelect(obj As DataGridCell) As Boolean
        ' The property is registered as Boolean with default False, so a cell that never had it
        ' set returns False.
        Return obj.GetValue(SingleClickToSelectProperty)
    End Function

    ''' <summary>Sets the Single Click to Select Property on a chosen DataGridCell
    ''' </summary>
    ''' <param name="obj">object to which you attach the Property</param>
    ''' <param name="value">Boolean value. True if you attach makes it.</param>
    Public Shared Sub SetSingleClickToSelect(obj As DataGridCell, value As Boolean)
        obj.SetValue(SingleClickToSelectProperty, value)
    End Sub

    ''' <summary>Called upon changing the SingleClickToSelect Property. 
    ''' If changed to true. Method to attach the needed PreviewMouseLeftButtonDown EventHandler to the Control.
    ''' Makes every DataGridCell to which the Property is attached, single clickable to being selected.
    ''' </summary>
    ''' <param name="obj">Underlying DependencyObj on which the Property was changed. Used to register the EventHandler to</param>
    ''' <param name="e">PropertyChangedEventArgs if Property has been Changed</param>
    Private Shared Sub OnSingleClickToSelectPropertyChanged(obj As DependencyObject,
      e As DependencyPropertyChangedEventArgs)
        ' Only UIElements expose PreviewMouseLeftButtonDown, so any other target is ignored and
        ' keeps no handler.
        Dim UIElementObj = TryCast(obj, UIElement)
        If UIElementObj Is Nothing Then
            Return
        End If

        ' WPF raises this callback only when the value actually changes, so setting True
        ' repeatedly does not add the handler twice. Setting False removes it again.
        If CType(e.NewValue, Boolean) Then
            AddHandler UIElementObj.PreviewMouseLeftButtonDown,
              AddressOf OnPreviewMouseLeftButtonDownSelectCell
        Else
            RemoveHandler UIElementObj.PreviewMouseLeftButtonDown,
              AddressOf OnPreviewMouseLeftButtonDownSelectCell
        End If
    End Sub

    ''' <summary>Calls for Cell to get selected if clicked on. EventHandler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Shared Sub OnPreviewMouseLeftButtonDownSelectCell(sender As Object, e As MouseButtonEventArgs)

        Dim cell As DataGridCell = TryCast(sender, DataGridCell)
        If cell.IsNull Then
            Return
        End If
        ' A cell already in edit keeps the click for its editor, and a read-only cell is left to
        ' the grid's default handling.
        If cell Is Nothing OrElse cell.IsEditing OrElse cell.IsReadOnly Then
            Return
        End If

        ' Datenzelle nach Klick markiert
        If Not cell.IsFocused Then
            ' The handler runs in the tunnelling Preview phase, before the cell's own mouse
            ' handling. It does not mark the event handled, so the normal click still follows.
            cell.Focus()
        End If

        ' Selection follows the grid's SelectionUnit. Row mode selects the containing row, and any
        ' other mode selects the cell itself. With no DataGrid ancestor the cell is focused but
        ' not selected.
        Dim dataGrid = FindVisualParent(Of DataGrid)(cell)
        If Not dataGrid Is Nothing Then
            If Not dataGrid.SelectionUnit = DataGridSelectionUnit.FullRow Then
                If Not cell.IsSelected Then
                    cell.IsSelected = True
                End If
            Else
                Dim row = FindVisualParent(Of DataGridRow)(cell)
                If row IsNot Nothing AndAlso Not row.IsSelected Then
                    row.IsSelected = True
                End If
            End If
        End If
    End Sub

#Region "SingleClickToEdit"

    <AttachedPropertyBrowsableForChildren(IncludeDescendants:=False)>
    <AttachedPropertyBrowsableForType(GetType(TextBox))>
    <AttachedPropertyBrowsableForType(GetType(ComboBox))>
    <AttachedPropertyBrowsableForType(GetType(DataGridCell))>
    Public Shared Function GetSingleClickToEdit(obj As DependencyObject) As Boolean
        Return obj.GetValue(SingleClickToEditProperty)
    End Function

    Public Shared Sub SetSingleClickToEdit(obj As DependencyObject,
      value As Boolean)
        obj.SetValue(SingleClickToEditProperty, value)
    End Sub

    Public Shared ReadOnly SingleClickToEditProperty As DependencyProperty =
       DependencyProperty.RegisterAttached(
          "SingleClickToEdit",
          GetType(Boolean),
          GetType(DataGridCellProperties),
          New PropertyMetadata(False,
                               AddressOf OnSingleClickToEditPropertyChanged))

    ''' <summary>
    ''' Only TextBox, ComboBox and DataGridCell, including their subclasses, get a handler. On any
    ''' other object setting the property has no effect.
    ''' </summary>
    Private Shared Sub OnSingleClickToEditPropertyChanged(
          d As DependencyObject,
          e As DependencyPropertyChangedEventArgs)


        If d.GetType() Is GetType(TextBox) OrElse d.GetType().IsSubclassOf(GetType(TextBox)) Then
            Dim textBox As TextBox = CType(d, TextBox)
            If CType(e.NewValue, Boolean) Then
                ' The work waits for Loaded, since focus only takes once the control is in a
                ' visual tree.
                AddHandler textBox.Loaded, AddressOf TextboxLoaded
            Else
                RemoveHandler textBox.Loaded, AddressOf TextboxLoaded
            End If

        ElseIf d.GetType() Is GetType(ComboBox) OrElse d.GetType().IsSubclassOf(GetType(ComboBox)) Then
            Dim comboBox As ComboBox = CType(d, ComboBox)
            If CType(e.NewValue, Boolean) Then
                AddHandler comboBox.Loaded, AddressOf ComboBoxLoaded
            Else
                RemoveHandler comboBox.Loaded, AddressOf ComboBoxLoaded
            End If

        ElseIf d.GetType() Is GetType(DataGridCell) OrElse d.GetType().IsSubclassOf(GetType(DataGridCell)) Then
            Dim dataGridCell As DataGridCell = CType(d, DataGridCell)
            If CType(e.NewValue, Boolean) Then
                ' Handler: DataGridCell soll selektierbar & editierbar sein.
                AddHandler dataGridCell.PreviewMouseLeftButtonDown, AddressOf DataGridCellPreviewMouseLeftButtonDown
            Else
                ' Handler entfernen
                RemoveHandler dataGridCell.PreviewMouseLeftButtonDown, AddressOf DataGridCellPreviewMouseLeftButtonDown
            End If
        End If
    End Sub

    Private Shared Sub TextboxLoaded(sender As Object, e As RoutedEventArgs)
        Dim textBox As TextBox = TryCast(sender, TextBox)
        textBox.Focus()
        ' The caret goes after the last character, so typing appends. A text of length 5 puts it
        ' at index 5.
        textBox.CaretIndex = textBox.Text.Length
    End Sub

    Private Shared Sub ComboBoxLoaded(sender As Object, e As RoutedEventArgs)
        Dim comboBox As ComboBox = TryCast(sender, ComboBox)
        ' The drop-down opens as soon as the box loads, so one click already shows the choices.
        comboBox.IsDropDownOpen = True
    End Sub

    Private Shared Sub DataGridCellPreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Dim cell As DataGridCell = TryCast(sender, DataGridCell)
        If cell IsNot Nothing AndAlso Not cell.IsEditing AndAlso Not cell.IsReadOnly Then
            If Not cell.IsFocused Then cell.Focus()
            Dim dataGrid As DataGrid = FindVisualParent(Of DataGrid)(cell)
            If dataGrid IsNot Nothing Then
                ' Unlike the select-only handler, row mode here also switches the cell into edit.
                ' In cell mode the click only selects.
                If dataGrid.SelectionUnit <> DataGridSelectionUnit.FullRow Then
                    If Not cell.IsSelected Then cell.IsSelected = True
                Else
                    Dim row As DataGridRow = FindVisualParent(Of DataGridRow)(cell)
                    If row IsNot Nothing AndAlso Not row.IsSelected Then row.IsSelected = True
                    cell.IsEditing = True
                End If
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The search starts with the element itself, so a matching element is returned as is. It ends
    ''' with Nothing at the root or at the first ancestor that is not a UIElement.
    ''' </summary>
    Private Shared Function FindVisualParent(Of T As UIElement)(ByVal element As UIElement) As T
        Dim parent = element
        While Not parent Is Nothing
            Dim correctlyTyped = TryCast(parent, T)
            If Not correctlyTyped Is Nothing Then
                Return correctlyTyped
            End If

            parent = TryCast(VisualTreeHelper.GetParent(parent), UIElement)
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first search below obj, with obj itself excluded. It returns the first match in child
    ''' order, or Nothing.
    ''' </summary>
    Private Shared Function FindVisualChild(Of T As DependencyObject)(ByVal obj As DependencyObject) As T
        For i = 0 To VisualTreeHelper.GetChildrenCount(obj) - 1
            Dim child = VisualTreeHelper.GetChild(obj, i)


            If Not child Is Nothing AndAlso TypeOf child Is T Then
                Return CType(child, T)

            Else
                Dim childOfChild = FindVisualChild(Of T)(child)

                If Not childOfChild Is Nothing Then
                    Return childOfChild
                End If
            End If

        Next

        Return Nothing
    End Function
End Class
End Namespace
