' Exposes the shared management ApplicationInfo through a static GetInfo call that simply forwards
' to it.
Imports CynoDor.Project.ManagementData

Public Class ApplicationInfo

    Public Shared Function GetInfo() As CynoDor.Project.Management.Shared.ApplicationInfo
        Return CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo
    End Function
End Class
