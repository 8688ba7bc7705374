' Tracks one application's license use and marks it with a file on disk. Setting FileName writes
' the machine name and Windows user name into that file and keeps it open. Disposing closes the
' file and deletes it. LicenseLogManager keeps these objects per application and disposes each one
' when its license is freed.
Imports System.IO
Imports CynoDor.[Shared].Tools
Imports CynoDor.Project.ManagementRunModes

Namespace License
Public Class LicLog
  Implements IDisposable
  '// --------------------------------------------------------------
  '// private member
  '// --------------------------------------------------------------
  Private _fileName As String
  Private _fileStream As FileStream
  '// --------------------------------------------------------------
  '// public property
  '// --------------------------------------------------------------
  Public Property LicenseLogID As Guid
  Public Property LicenseID As Guid
  Public Property AppName As String
  Public Property FileName As String
    Get
      Return Me._fileName
    End Get
    Set(ByVal value As String)
      ' Only a changed name reopens the file; assigning the same name again leaves the current
      ' file and stream untouched.
      If Me._fileName <> value Then
        Me._fileName = value
        If Not Me._fileStream Is Nothing Then
          Me._fileStream.Close()
          ApplicationInfo.GetInfo.Debug.Write("Filename DeleteFile: " & value, "LicLog")
          InOut.DeleteFile(value)
        End If
        ' WriteAllText creates or overwrites the file before it is opened, so FileMode.Open below
        ' does not fail for a missing file.
        File.WriteAllText(value, String.Format("Computername:{0}{1}Windowsanmeldename:{2}", Environment.MachineName, Environment.NewLine, Environment.UserName))
        ApplicationInfo.GetInfo.Debug.Write("Filename CreateFile: " & value, "LicLog")
        ' The stream stays open until the next name change or Dispose, so the file is held for the
        ' object's lifetime.
        Me._fileStream = New FileStream(value, FileMode.Open)
      End If
    End Set
  End Property
  Public Property TypeMapBasic As String
  Public Property LicenseType As LicenseBL.LicenseTypeEnum
  Public Property LicenseTypeUsed As LicenseBL.LicenseTypeEnum
  '// --------------------------------------------------------------
  '// protected methods
  '// --------------------------------------------------------------
#Region " IDisposable Support "
  Private _disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' After the first call the flag stays set, so a repeated Dispose does nothing. If FileName was
    ' never set, there is no stream and nothing is deleted.
    If Not Me._disposedValue Then
      If disposing Then
        Try
          If Not Me._fileStream Is Nothing Then
            Me._fileStream.Close()
            ApplicationInfo.GetInfo.Debug.Write("Dispose DeleteFile: " & Me.FileName, "LicLog")
            InOut.DeleteFile(Me.FileName)
          End If
        Catch ex As Exception
          ApplicationInfo.GetInfo.Protocol.Write(ex)
        End Try
      End If
    End If
    Me._disposedValue = True
  End Sub
  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in Dispose(disposing As Boolean) ein.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region
End Class
End Namespace
