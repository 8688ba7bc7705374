' Implements a WPF dialog in which the user picks or types a group name. The combo box shows the
' allowed groups, sorted and grouped by folder. A dictionary maps group names that may not be
' modified to the message shown for them. Both the GroupName setter and the PreviewTextInput
' handler compare the upper-cased input against the dictionary's keys; on a match they disable OK
' and show that message in LblMsg. OK copies the combo text into SelectedGroup and closes the
' dialog with DialogResult True.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.Fehler
Imports CynoDor.Project2.ConflictManagement.ViewModel

Namespace ConflictManagement
Public Class GroupSelector

    ''' <summary>
    ''' selectedtablevm is a group value to preselect. In pGroupsNotAllowToModify, each key is a
    ''' group name and each value is the text to display for it.
    ''' </summary>
    Public Sub New(ByVal selectedtablevm As String, ByVal grouplist As List(Of DataTypes.LinqGroupListItem), ByVal pGroupsNotAllowToModify As Dictionary(Of String, String))
        InitializeComponent()

        Try
            ' Both lists are stored before the combo is filled because the GroupName setter and
            ' the text-input handler read them.
            GroupsNotAllowToModify = pGroupsNotAllowToModify
            GroupsAllowedToModify = grouplist

            ' With an empty list, the combo gets no items and nothing is preselected.
            If grouplist.Count > 0 Then
                CbxGroups.ItemsSource = GetGroupList(grouplist)
                CbxGroups.SelectedValue = selectedtablevm
            End If
            ' Binding to this window itself lets XAML bindings reach its properties.
            DataContext = Me
        Catch ex As Exception
            ' A failure is shown to the user, and the dialog still opens.
            Message.Show(ex)
        End Try
    End Sub

    Private _groupName As String
    Public Property GroupName As String
        Get
            Return _groupName
        End Get
        Set
            ' The untrimmed text is kept for the getter; only a trimmed, upper-cased copy is used
            ' for matching.
            _groupName = Value
            Value = Value.Trim().ToUpper()
            Dim inGroupsAllowedToModifyCount = GroupsAllowedToModify.Where(Function(gr) gr.Name.ToUpper() = Value).Count

            Dim inGroupsNotAllowToModify = GroupsNotAllowToModify.Where(Function(grp) grp.Key.ToUpper() = Value).ToList

            ' OK is enabled when the name is an allowed group or is absent from the forbidden
            ' list. For example, " abc" matches key "ABC" with message "x"; if no allowed group is
            ' named ABC, OK is disabled and "x" is shown. A name in both lists stays enabled.
            If (inGroupsAllowedToModifyCount > 0 Or inGroupsNotAllowToModify.Count = 0) Then
                BtnOk.IsEnabled = True
                LblMsg.Text = ""
            ElseIf inGroupsNotAllowToModify.Count > 0 Then
                BtnOk.IsEnabled = False
                LblMsg.Text = inGroupsNotAllowToModify(0).Value
            End If
        End Set
    End Property

    Public Property SelectedGroup As String
    Private Property GroupsAllowedToModify As List(Of DataTypes.LinqGroupListItem)
    Private Property GroupsNotAllowToModify As Dictionary(Of String, String)

    Private Sub BtnOKClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnOk.Click
        Try
            ' The typed combo text is used, not SelectedValue, so a name that is not in the list
            ' can be returned.
            SelectedGroup = CbxGroups.Text
            DialogResult = True
            Close()
        Catch ex2 As Exception
            Message.Show(ex2)
        End Try
    End Sub

    Private Sub CboGroupsPreviewTextInput(ByVal sender As Object, ByVal e As TextCompositionEventArgs) Handles CbxGroups.PreviewTextInput
        Dim cbo As ComboBox = CType(sender, ComboBox)
        Dim userInput As String
        ' The event fires before e.Text is inserted, so the prospective text is formed by
        ' appending it to the current text.
        If cbo.Text = "" Then
            userInput = e.Text
        Else
            userInput = cbo.Text & e.Text
        End If

        userInput = userInput.Trim().ToUpper()

        ' Unlike the GroupName setter, this check ignores the allowed list and looks only at the
        ' forbidden keys.
        Dim inGroupsNotAllowToModify = GroupsNotAllowToModify.Where(Function(grp) grp.Key.ToUpper() = userInput).ToList

        If inGroupsNotAllowToModify.Count > 0 Then
            BtnOk.IsEnabled = False
            LblMsg.Text = inGroupsNotAllowToModify(0).Value

        Else
            BtnOk.IsEnabled = True
            LblMsg.Text = ""

        End If
    End Sub

    Private Function GetGroupList(ByVal groups As List(Of DataTypes.LinqGroupListItem)) As ListCollectionView
        ' The view sorts by GroupFolderName and then Name, and adds GroupFolderName group headers.
        ' The property names are looked up on the items by name.
        Dim v As ListCollectionView = New ListCollectionView(groups)
        v.SortDescriptions.Add(New SortDescription("GroupFolderName", ListSortDirection.Ascending))
        v.SortDescriptions.Add(New SortDescription("Name", ListSortDirection.Ascending))
        v.GroupDescriptions.Add(New PropertyGroupDescription("GroupFolderName"))
        Return v
    End Function

End Class
End Namespace
