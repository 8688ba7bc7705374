' Pairs a table view model with a window position, an order value and a group in a private nested
' holder.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ConflictManagement.ViewModel

Partial Public Class ManagementBL

    Partial Private Class WindowSortTable
        Public Property Table As TableVM
        Public Property WindowPos As Integer
        Public Property Order As Integer
        Public Property Group As Group
    End Class

End Class
