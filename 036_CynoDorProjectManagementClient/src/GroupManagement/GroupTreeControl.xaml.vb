' Code-behind for a WPF group tree that keeps the bindable SelectedMainItem dependency property in
' step with its GroupTreeControlVM and passes keyboard and mouse input to that view model. The
' view model is created lazily and becomes the DataContext in the constructor. A TreeView
' selection goes into the view model. Any view model property change copies its SelectedMainItem
' back into the dependency property, whose callback writes it to the view model again.
' IsReadonlyControl turns off Delete and right-click selection.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Client.Fehler
Imports System.Windows.Controls.Primitives
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel

Namespace GroupManagement

    Public Class GroupTreeControl
        Inherits BaseManagementControl
        Private _ViewModel As ViewModel.GroupTreeControlVM
        Private _isReadonlyControl As Boolean

        ''' <summary>
        ''' The change callback pushes a value set by binding into the view model; WPF runs it only
        ''' when the new value differs from the old one, which ends the round trip through
        ''' ViewModel_PropertyChanged.
        ''' </summary>
        Public Shared ReadOnly SelectedMainItemProperty As DependencyProperty =
            DependencyProperty.Register("SelectedMainItem", GetType(BaseTreeViewItem), GetType(GroupTreeControl),
                                        New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf SelectedMainItem_PropertyChanged)))

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            DataContext = ViewModel
        End Sub

        Friend ReadOnly Property ViewModel As ViewModel.GroupTreeControlVM
            Get

                If _ViewModel.IsNull Then
                    ' The view model gets this control as Owner, and the handler is attached only
                    ' once because the field is assigned only here.
                    _ViewModel = New ViewModel.GroupTreeControlVM With {.Owner = Me}
                    AddHandler _ViewModel.PropertyChanged, AddressOf ViewModel_PropertyChanged
                End If
                Return _ViewModel

            End Get
        End Property

        Property IsReadonlyControl As Boolean

            Set(value As Boolean)

                _isReadonlyControl = value
                ' Forwarded so the view model holds the same read-only state as the control.
                ViewModel.IsReadonlyControl = _isReadonlyControl

            End Set
            Get
                Return _isReadonlyControl
            End Get
        End Property

        Public Property SelectedMainItem As BaseTreeViewItem

            Get
                Return CType(GetValue(SelectedMainItemProperty), BaseTreeViewItem)
            End Get
            Set(value As BaseTreeViewItem)
                SetValue(SelectedMainItemProperty, value)
            End Set
        End Property

        Private Shared Sub SelectedMainItem_PropertyChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
            Dim depObject As GroupTreeControl = DirectCast(sender, GroupTreeControl)
            depObject.SelectedMainItem_Changed(sender, e)
        End Sub

        Private Sub SelectedMainItem_Changed(ByVal sender As System.Object, ByVal dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
            ViewModel.SelectedMainItem = SelectedMainItem
        End Sub

        Private Sub ViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

            ' Runs for every property the view model reports, not only SelectedMainItem; assigning
            ' an equal value raises no further callback.
            SelectedMainItem = ViewModel.SelectedMainItem
        End Sub


        Private Sub GroupTreeViewItem_Selected(sender As Object, e As RoutedEventArgs)

            ' Selection events that arrive before the control is loaded are ignored, so nothing is
            ' scrolled into view before then.
            If Not IsLoaded Then Return
            If TypeOf e.OriginalSource Is TreeViewItem Then
                Dim treeViewItem As TreeViewItem = DirectCast(e.OriginalSource, TreeViewItem)
                treeViewItem.BringIntoView()
            End If
        End Sub

        Private Sub GroupTreeView_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles GroupTreeView.SelectedItemChanged

            ' Checks the backing field rather than the property so this handler never creates the
            ' view model; PreventSelectedChanged lets the view model mute it.
            If _ViewModel.IsNotNull AndAlso _ViewModel.PreventSelectedChanged Then Return

            Try

                Dim treeView As TreeView = DirectCast(sender, TreeView)
                ' A selected item that cannot be converted to BaseTreeViewItem makes CType throw,
                ' and the error is shown rather than propagated.
                ViewModel.SelectedMainItem = CType(treeView.SelectedItem, BaseTreeViewItem)

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub


        Private Sub GroupTreeVie_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles GroupTreeView.KeyDown

            Try
                If IsReadonlyControl Then Return
                Select Case e.Key
                    Case Key.Delete
                        ViewModel.DeleteExecute()
                End Select

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub GroupTreeView_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles GroupTreeView.MouseRightButtonDown
            If IsReadonlyControl Then Return
            ' Walks up from the clicked element to its TreeViewItem so a right-click selects the
            ' row under the mouse; clicks outside any item leave the selection unchanged.
            Dim treeViewItem As TreeViewItem = DirectCast(e.OriginalSource, DependencyObject).FindAnchestor(Of TreeViewItem)()

            If treeViewItem Is Nothing Then Return
            Dim viewModelItem As BaseTreeViewItem = TryCast(treeViewItem.DataContext, BaseTreeViewItem)
            If viewModelItem IsNot Nothing Then viewModelItem.IsSelected = True

        End Sub


        Private Sub ImageLoupe_OnMouseUp(sender As Object, e As MouseButtonEventArgs)

            ViewModel.FindNextCommand.Execute(Nothing)
        End Sub
        Private Sub Filter_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles txtFilter.IsVisibleChanged
            txtFilter.Focus()
        End Sub
        Private Sub Filter_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtFilter.KeyDown

            If e.Key = Key.Enter Or e.Key = Key.F3 Then ViewModel.FindNextCommand.Execute(Nothing)
            ' Marking F3 handled stops Control_KeyDown from running FindNext a second time as the
            ' event bubbles; Enter stays unhandled because that handler ignores it.
            If e.Key = Key.F3 Then e.Handled = True
        End Sub
        Private Sub Control_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
            ' F3 pressed elsewhere in the control searches only while the filter box is visible.
            If e.Key = Key.F3 And ViewModel.IsVisibleFilter Then ViewModel.FindNextCommand.Execute(Nothing)
        End Sub

        Private Sub ImageClearFilter_OnMouseUp(sender As Object, e As MouseButtonEventArgs)
            ViewModel.Filter = String.Empty
        End Sub
    End Class
End Namespace
