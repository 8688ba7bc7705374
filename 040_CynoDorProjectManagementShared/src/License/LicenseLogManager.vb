' Keeps the license logs of the running applications, at most one per application name, with names
' compared without regard to case. When a log is removed or the manager is disposed, its license
' is handed back to the license business layer by LicenseLogID, and then the log is disposed,
' which deletes its marker file. LicenseServer separately wraps the license data layer to list,
' borrow and return application licenses, and each of its calls uses its own short-lived data
' object.
Imports CynoDor.Project.ManagementRunModes

Namespace License
#Region "BL/GUI"
Public Class LicenseLogManager
  Implements IDisposable
  '// --------------------------------------------------------------
  '// private member
  '// --------------------------------------------------------------
  Private _logs As List(Of LicLog)
  Private _disposedValue As Boolean
  '// --------------------------------------------------------------
  '// private properties
  '// --------------------------------------------------------------
  Private ReadOnly Property Logs As List(Of LicLog)
    Get
      ' The list is created on first access, so callers never see Nothing.
      If _logs.IsNull Then
        _logs = New List(Of LicLog)
      End If
      Return _logs
    End Get
  End Property
  '// --------------------------------------------------------------
  '// public methods
  '// --------------------------------------------------------------
  Public Sub Add(ByVal log As LicLog)
    ' A log whose AppName matches an existing one, for example "Editor" against "editor", is
    ' silently dropped, not replaced.
    Dim count = (From l In Logs Where l.AppName.ToLower() = log.AppName.ToLower()).Count
    If count = 0 Then
      Logs.Add(log)
    End If
  End Sub
  Public Sub Remove(ByVal appName As String)
    Dim l = GetLicenseLog(appName)
    If Not l Is Nothing Then
      Dim bl As New LicenseBL(ApplicationInfo.GetInfo.User, ApplicationInfo.GetInfo.ApplicationType)
      ' The license is freed before the log is disposed and dropped from the list.
      bl.FreeLicense(l.LicenseLogID)
      l.Dispose()
      Logs.Remove(l)
    End If
  End Sub
  Public Function GetLicenseType(ByVal appName As String) As LicenseBL.LicenseTypeEnum
    Dim log = GetLicenseLog(appName)
    If Not log Is Nothing Then
      Return log.LicenseType
    End If
    ' Unknown applications report Info.
    Return LicenseBL.LicenseTypeEnum.Info
  End Function
  Private Function GetLicenseLog(ByVal appName As String) As LicLog
    Dim count = (From l In Logs Where l.AppName.ToLower() = appName.ToLower()).Count
    ' Only an exact single match is returned; because Add keeps names unique, the count is
    ' normally 0 or 1.
    If count = 1 Then
      Return (From l In Logs Where l.AppName.ToLower() = appName.ToLower() Select l).First()
    End If
    Return Nothing
  End Function
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not _disposedValue Then
      If disposing Then
        Dim bl As New LicenseBL(ApplicationInfo.GetInfo.User, ApplicationInfo.GetInfo.ApplicationType)
        For Each l In Logs
          bl.FreeLicense(l.LicenseLogID)
          l.Dispose()
        Next
        Logs.Clear()
      End If
    End If
    _disposedValue = True
  End Sub

  ' Dieser Code wird von Visual Basic hinzugefügt, wenn das Dispose-Muster korrekt implementiert wird.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der overrides Dispose(disposing As Boolean) weiter oben ein.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class
#End Region
#Region "Server"
Public Class LicenseServer
  Public Function GetAvailableLicense() As List(Of CynoDor.Project.ManagementData.AppLicense)
    Using bl As New LicenseDataBL
      ' Only licenses with both full and info counts above zero are listed, sorted by AppName.
      ' ToList materializes the result before the data object is disposed.
      Return (From a In bl.GetAppLicense Where a.CountFullCurrent > 0 AndAlso a.CountInfoCurrent > 0 Order By a.AppName Select a).ToList
    End Using
  End Function
  Public Sub BorrowLicense(ByVal license As CynoDor.Project.ManagementData.AppLicense)
    Using bl As New LicenseDataBL
      bl.BorrowLicense(license)
    End Using
  End Sub
  Public Sub UnBorrowLicense(ByVal license As CynoDor.Project.ManagementData.AppLicense)
    Using bl As New LicenseDataBL
      bl.UnBorrowLicense(license)
    End Using
  End Sub
End Class
#End Region
End Namespace
