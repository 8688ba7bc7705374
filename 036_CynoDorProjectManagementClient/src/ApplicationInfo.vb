' Client-side access to the shared application info, plus the startup arguments.
Imports CynoDor.Project.Management.Shared

Public Class ApplicationInfo
  Public Shared Function GetInfo() As [Shared].ApplicationInfo
    Return [Shared].ApplicationInfo.GetInfo
  End Function

  Public Shared Property StartupArgs As String()
End Class
