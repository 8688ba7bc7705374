Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ViewModel

Namespace TreeComboBox
  ''' <summary>
  ''' Combo box for choosing the group of a macro in the macro grid: Groups are offered,
  ''' SelectedGroup is the chosen group node.
  ''' </summary>
  Public Class GroupComboBox
    Inherits ComboBox

    Public Shared ReadOnly GroupsProperty As DependencyProperty = DependencyProperty.Register("Groups", GetType(IEnumerable), GetType(GroupComboBox), New PropertyMetadata(Nothing, AddressOf GroupsChanged))
    Public Shared ReadOnly SelectedGroupProperty As DependencyProperty = DependencyProperty.Register("SelectedGroup", GetType(GroupTreeViewItem), GetType(GroupComboBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly ShowButtonProperty As DependencyProperty = DependencyProperty.Register("ShowButton", GetType(Boolean), GetType(GroupComboBox), New PropertyMetadata(True))
    Public Shared ReadOnly IsPopupOpenProperty As DependencyProperty = DependencyProperty.Register("IsPopupOpen", GetType(Boolean), GetType(GroupComboBox), New PropertyMetadata(False))

    Public Property Groups As IEnumerable
      Get
        Return CType(GetValue(GroupsProperty), IEnumerable)
      End Get
      Set(value As IEnumerable)
        SetValue(GroupsProperty, value)
      End Set
    End Property

    Public Property SelectedGroup As GroupTreeViewItem
      Get
        Return CType(GetValue(SelectedGroupProperty), GroupTreeViewItem)
      End Get
      Set(value As GroupTreeViewItem)
        SetValue(SelectedGroupProperty, value)
      End Set
    End Property

    Public Property ShowButton As Boolean
      Get
        Return CBool(GetValue(ShowButtonProperty))
      End Get
      Set(value As Boolean)
        SetValue(ShowButtonProperty, value)
      End Set
    End Property

    Public Property IsPopupOpen As Boolean
      Get
        Return CBool(GetValue(IsPopupOpenProperty))
      End Get
      Set(value As Boolean)
        SetValue(IsPopupOpenProperty, value)
      End Set
    End Property

    Private Shared Sub GroupsChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim box = CType(d, GroupComboBox)
      box.ItemsSource = CType(e.NewValue, IEnumerable)
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
      MyBase.OnSelectionChanged(e)
      Dim grp = TryCast(SelectedItem, CynoDor.Project.ManagementData.Group)
      SelectedGroup = If(grp Is Nothing, TryCast(SelectedItem, GroupTreeViewItem), New GroupTreeViewItem(grp, False))
    End Sub

  End Class
End Namespace
