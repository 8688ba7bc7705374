' Wraps the standard Windows Forms folder, open-file and save-file dialogs in static helpers. The
' shorter overloads fill in defaults and hand off to the fullest overload of their group. Each
' full overload builds a dialog, presets only the options it was given, shows it, reads the answer
' and disposes the dialog before returning. Cancelling yields an empty string for folders and
' Nothing for opened files, while the save dialog returns its FileName whatever the user chose.
Option Explicit On
Imports System.Windows.Forms

Namespace Dialogs
  Public Class InOut
    Public Shared Function BrowseFolderDLG(ByVal startFolder As String) As String
      ' Defaults are the Desktop as tree root, the dialog's own description and no new-folder
      ' button.
      Return BrowseFolderDLG(System.Environment.SpecialFolder.Desktop, startFolder, Nothing, False)
    End Function
    Public Shared Function BrowseFolderDLG(ByVal startFolder As String, ByVal description As String) As String
      Return BrowseFolderDLG(System.Environment.SpecialFolder.Desktop, startFolder, description, False)
    End Function
    Public Shared Function BrowseFolderDLG(ByVal startFolder As String, ByVal description As String, ByVal showNewFolderBtn As Boolean) As String
      Return BrowseFolderDLG(System.Environment.SpecialFolder.Desktop, startFolder, description, showNewFolderBtn)
    End Function
    Public Shared Function BrowseFolderDLG(ByVal rootFolder As Environment.SpecialFolder, ByVal startFolder As String, _
                                           ByVal description As String, ByVal showNewFolderBtn As Boolean) As String
      Dim dlgFolder As Windows.Forms.FolderBrowserDialog
      dlgFolder = New Windows.Forms.FolderBrowserDialog

      dlgFolder.RootFolder = rootFolder
      dlgFolder.ShowNewFolderButton = showNewFolderBtn
      If description IsNot Nothing Then dlgFolder.Description = description

      Dim result As String
      ' UNC paths are checked separately because splitting on backslashes gives "", "", server,
      ' share, and so on; for "\\srv\share\dir" serverName is "srv".
      If startFolder.StartsWith("\\") Then
        Dim ps = startFolder.Split("\"c)
        Dim serverName As String = ps(2)
        ' LastIndexOf above 2 means a backslash follows the server name. "\\srv" gives 1, which
        ' skips this branch, and "\\srv\" gives 5.
        If startFolder.LastIndexOf("\") > 2 Then 'also mehr als ein "\"
          If ps(3) <> "" Then 'aber nicht "\\"
            ' A share path that does not exist falls back to the server root, so the dialog still
            ' opens near the intended place.
            If System.IO.Directory.Exists(startFolder) Then
              dlgFolder.SelectedPath = startFolder
            Else
              dlgFolder.SelectedPath = "\\" & serverName
            End If
          Else
            dlgFolder.SelectedPath = startFolder
          End If
        Else
          dlgFolder.SelectedPath = startFolder
        End If
      Else
        ' A local folder is preset only if it exists; otherwise the dialog keeps its default
        ' selection.
        If System.IO.Directory.Exists(startFolder) Then dlgFolder.SelectedPath = startFolder
      End If


      ' The dialog is owned by the currently active form, if there is one; any answer other than
      ' OK becomes an empty string.
      If dlgFolder.ShowDialog(Form.ActiveForm) <> DialogResult.OK Then
        result = ""
      Else
        ' A trailing backslash is added so callers can append file names directly: "C:\Data"
        ' becomes "C:\Data\", and "C:\" stays unchanged.
        If Not dlgFolder.SelectedPath.EndsWith("\") Then
          result = dlgFolder.SelectedPath & "\"
        Else
          result = dlgFolder.SelectedPath
        End If
      End If

      dlgFolder.Dispose()
      dlgFolder = Nothing
      Return result
    End Function

    ''' <summary>
    ''' Single-selection shortcut that returns the first chosen file, or Nothing when the dialog was
    ''' cancelled.
    ''' </summary>
    Public Shared Function OpenFileDLG(ByVal initDirectory As String, ByVal filter As String, ByVal title As String) As String
      Dim fn As String() = OpenFileDLG(initDirectory, filter, title, Nothing, False)
      If fn IsNot Nothing AndAlso fn.Length > 0 Then
        Return fn(0)
      Else
        Return Nothing
      End If
    End Function
    Public Shared Function OpenFileDLG(ByVal initDirectory As String, ByVal filter As String, _
                                       ByVal title As String, ByVal fName As String) As String
      Dim fn As String() = OpenFileDLG(initDirectory, filter, title, fName, False)
      If fn IsNot Nothing AndAlso fn.Length > 0 Then
        Return fn(0)
      Else
        Return Nothing
      End If
    End Function
    ''' <summary>
    ''' result stays Nothing unless the user confirms with OK; FileNames then holds every selected
    ''' file, which is exactly one when multiselect is False.
    ''' </summary>
    Public Shared Function OpenFileDLG(ByVal initDirectory As String, ByVal filter As String, ByVal title As String, _
                                       ByVal fName As String, ByVal multiselect As Boolean) As String()
      Dim result As String() = Nothing
      Dim dlgBrowse As OpenFileDialog
      dlgBrowse = New OpenFileDialog

      ' The initial directory is applied only if it exists, so a stale or Nothing path leaves the
      ' dialog's default in place.
      If System.IO.Directory.Exists(initDirectory) Then dlgBrowse.InitialDirectory = initDirectory
      If filter IsNot Nothing Then dlgBrowse.Filter = filter
      If title IsNot Nothing Then dlgBrowse.Title = title
      dlgBrowse.Multiselect = multiselect
      If fName IsNot Nothing Then dlgBrowse.FileName = fName

      If dlgBrowse.ShowDialog() = DialogResult.OK Then
        result = dlgBrowse.FileNames
      End If

      dlgBrowse.Dispose()
      dlgBrowse = Nothing
      Return result
    End Function

    Public Shared Function SaveFileDLG() As String
      ' With no arguments, the dialog starts in "C:\" and uses no filter and no title.
      Return SaveFileDLG("C:\", Nothing, Nothing)
    End Function
    Public Shared Function SaveFileDLG(ByVal initDirectory As String) As String
      Return SaveFileDLG(initDirectory, Nothing, Nothing)
    End Function
    Public Shared Function SaveFileDLG(ByVal initDirectory As String, ByVal filter As String, ByVal title As String) As String
      Dim dlgSave As SaveFileDialog
      dlgSave = New SaveFileDialog

      If filter IsNot Nothing Then dlgSave.Filter = filter
      If title IsNot Nothing Then dlgSave.Title = title
      If System.IO.Directory.Exists(initDirectory) Then dlgSave.InitialDirectory = initDirectory

      ' The user is asked before an existing file is chosen as the target.
      dlgSave.OverwritePrompt = True
      ' The dialog's return value is ignored. Because no FileName was preset, a cancelled dialog
      ' leaves it empty, and callers treat "" as a cancel.
      dlgSave.ShowDialog(Form.ActiveForm)

      Dim result As String = dlgSave.FileName

      dlgSave.Dispose()
      dlgSave = Nothing
      Return result
    End Function
  End Class
End Namespace
