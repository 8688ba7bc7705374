' Hosts manager sub-controls in tabs and passes settings on to them. Setting ContextType, Groups
' or IsReadonlyControl assigns the value to each control in a fixed list, and Refresh or
' RefreshAsync calls the same method on each. The list is rebuilt from the nine child controls on
' every access, in the order shown. Switching tabs refreshes only the control in the newly
' selected tab.
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData

Namespace Manager
Public Class ManagerControl
    Public Sub New()
        InitializeComponent()
        ' Only the search tab's visibility depends on UseDbSearch. CtlSearch stays in the list, so
        ' it still receives settings and refreshes.
        Me.TabSearch.Visibility = ApplicationInfo.GetInfo.UseDbSearch.ToVisibility
        AddHandler Me.TabControl1.SelectionChanged, AddressOf TabControl1_SelectionChanged
    End Sub

    Private ReadOnly Property ManagerControls() As IEnumerable(Of BaseManagerControl)
        Get
            Dim ctrls As New List(Of BaseManagerControl)
            ctrls.Add(CtlMacro)
            ctrls.Add(CtlMultiSql)
            ctrls.Add(CtlNamedViews)
            ctrls.Add(CtlThemes)
            ctrls.Add(CtlMapStyle)
            ctrls.Add(CtlMultiEditor)
            ctrls.Add(CtlLink)
            ctrls.Add(CtlWindow)

            ctrls.Add(CtlSearch)
            Return ctrls
        End Get
    End Property

    Public WriteOnly Property ContextType As ContextType
        Set(ByVal value As ContextType)
            For Each itm In Me.ManagerControls
                itm.ContextType = value
            Next
        End Set
    End Property

    Public WriteOnly Property Groups As List(Of Group)
        Set(ByVal value As List(Of Group))
            For Each itm In Me.ManagerControls
                itm.Groups = value
            Next
        End Set
    End Property

    Public WriteOnly Property IsReadonlyControl As Boolean
        Set(ByVal value As Boolean)
            For Each itm In Me.ManagerControls
                itm.IsReadonlyControl = value
            Next
        End Set
    End Property

    Public Sub Refresh()
        For Each itm In Me.ManagerControls
            itm.Refresh()
        Next
    End Sub

    Public Sub RefreshAsync()
        For Each itm In Me.ManagerControls
            itm.RefreshAsync()
        Next
    End Sub

    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        If e.IsNull() Then Return
        ' SelectionChanged is a routed event and can bubble up from selectors inside a tab, so
        ' events whose source is not a TabControl are dropped here.
        Dim tabCtrl As TabControl = TryCast(e.Source, TabControl)
        If tabCtrl.IsNull Then Return
        Dim itm As ContentControl = tabCtrl.SelectedItem
        ' Tabs whose content is not a BaseManagerControl are not refreshed.
        If TypeOf itm.Content Is BaseManagerControl Then
            Dim EventCtrl As BaseManagerControl = itm.Content
            EventCtrl.RefreshAsync()
        End If
    End Sub
End Class
End Namespace
