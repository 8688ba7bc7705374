' Pairs a user with a list of macros, keeping both references exactly as the constructor receives
' them.
Imports CynoDor.Project.ManagementData

Namespace UserManagement.ViewModel
    Public Class UserRights
        Public Property CommonMacros As List(Of Macro)
        Public Property User As User

        Public Sub New(ByRef usr As User, ByRef macros As List(Of Macro))
            Me.User = usr
            Me.CommonMacros = macros
        End Sub
    End Class
End Namespace
