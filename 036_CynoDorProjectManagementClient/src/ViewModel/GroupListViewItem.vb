' Wraps one management-data Group as a list view item; the parameterless constructor leaves Group
' as Nothing.
Namespace ViewModel
Public Class GroupListViewItem

#Region "Eigenschaften"
    ''' <summary>
    ''' Die Gruppe
    ''' </summary>
    Public Property Group As CynoDor.Project.ManagementData.Group
#End Region

#Region "Konstruktor"
    Sub New()
    End Sub

    Public Sub New(ByVal grp As ManagementData.Group)
        Group = grp
    End Sub
#End Region
End Class
End Namespace
