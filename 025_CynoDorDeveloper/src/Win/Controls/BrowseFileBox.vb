' Text box control that takes a file path or hyperlink, typed or picked in a file dialog through a
' list entry, and adds a right-hand button that opens it. The constructor computes a default
' folder once. The dialog returns paths relative to that folder where it can, and the text-changed
' handler resolves the text back into _file, showing the button only for links or existing files.
' A button click launches _file, first through Tools.TabFileHandler and otherwise through the
' shell.
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Win.Dialogs
Imports CynoDor.Shared.Tools
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports CynoDor.Fehler
Imports CynoDor.Win.Controls
Imports CynoDor.Contracts.Developer

Namespace Win.Controls
Partial Friend Class BrowseFileBox
    Inherits BrowseBox


#Region "Private Fields"

    ''' <summary>
    ''' Full path or link resolved from the text box, or empty when nothing matches; LaunchFile and
    ''' the button icon read it.
    ''' </summary>
    Private _file As String
    ''' <summary>
    ''' Folder with a trailing backslash, used as the dialog's start folder and as the prefix for
    ''' relative names.
    ''' </summary>
    Private _defaultPath As String
    Private _standardIcon As Image

#End Region


#Region "Constructor"

    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        ' InitializeComponent must run first because InitializeControl2 uses TxtBox; any failure
        ' is rethrown wrapped with this control's info.
        Try
            'Dieser Aufruf ist für Windows Form-Designer erforderlich.
            InitializeComponent()

            'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            InitializeControl2()

        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try

    End Sub

#End Region


#Region "Private Methods"

    Private Sub InitializeControl2()
        Dim btn As New Infragistics.Win.UltraWinEditors.EditorButton

        Dim myImagelist As ImageList = ButtonImageListProvider.GetImageList()
        _standardIcon = myImagelist.Images(PictureButton.PicIndex.LittleBook)

        ' The rest of the class addresses this new button as ButtonsRight(1); it stays hidden
        ' until the text resolves to a link or an existing file.
        Me.TxtBox.ButtonsRight.Add(btn)

        Me.TxtBox.ButtonsRight(1).Visible = False
        Me.TxtBox.ButtonsRight(1).Appearance.Image = _standardIcon

        _defaultPath = GetDefaultPath()
    End Sub

    Private Sub BrowseFileBoxButtonClicked(ByVal sender As Object, _
                                           ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles MyBase.Txt1ButtonClick
        Try

            If e.Button Is Me.TxtBox.ButtonsRight(1) Then

                LaunchFile()
            End If

        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub BrowseFileBoxValuesAdded() Handles MyBase.Lst1ValuesAdded
        Try

            ' Adds the entry that Lst1SelectedIndexChanged2 treats as the request to open the file
            ' dialog.
            Me.LstBox.Items.Add(CynoDor.Resources.Resources.DLG_0311)

        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub Lst1SelectedIndexChanged2(ByRef handled As Boolean) Handles MyBase.Lst1SelectedIndexChanged
        Try
            If CStr(Me.LstBox.SelectedItem) = CynoDor.Resources.Resources.DLG_0311 Then

                Dim before As String = Me.TxtBox.Text
                Me.TxtBox.Text = SelectFile()

                ' SelectFile returns an empty string on cancel or error, so the previous text is
                ' restored rather than cleared.
                If Me.TxtBox.Text = "" Then
                    Me.TxtBox.Text = before
                End If

                handled = True
            Else
                handled = False
            End If

        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub Txt1TextChanged2() Handles MyBase.Txt1TextChanged
        Try
            Dim filePath As String = Me.TxtBox.Text

            ' Links are accepted without any existence check and always get the hyperlink icon.
            If Regexp.IsHyperLink(filePath) Then

                Me._file = filePath
                Me.TxtBox.ButtonsRight(1).Visible = True
                Me.TxtBox.ButtonsRight(1).Appearance.Image = Resource.GetResourceIcon("CynoDor.Hyperlink.ico").ToBitmap()

            Else

                ' Resolution order is an existing full path, then the text after _defaultPath,
                ' e.g. "spec.pdf" with C:\Proj\Docs\ gives C:\Proj\Docs\spec.pdf; otherwise _file
                ' is cleared and the button hidden.
                If Regexp.IsRegularPath(filePath) AndAlso System.IO.File.Exists(filePath) Then

                    Me._file = Me.TxtBox.Text

                ElseIf System.IO.File.Exists(_defaultPath & filePath) Then

                    Me._file = _defaultPath & Me.TxtBox.Text
                Else

                    Me._file = ""

                End If

                If File.Exists(Me._file) Then
                    Me.TxtBox.ButtonsRight(1).Visible = True
                    TryToCreateExecuteImage()
                Else
                    Me.TxtBox.ButtonsRight(1).Visible = False
                End If

            End If

        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Function GetSelectionFileInfo() As FileInfo
        Dim gcfPath As String

        ' Uses the table of the current selection when it has rows, otherwise the dialog's table,
        ' and falls back to the Gcf path when the table has no file path.
        If Me.KarteiBL.DataGis.Selection.RowCount > 0 Then
            Dim TableName As String = Me.KarteiBL.DataGis.Selection.BaseTableName
            gcfPath = Me.KarteiBL.DataGis.Table(TableName).FilePath
        Else
            gcfPath = Me.KarteiBL.DataGis.Table(Me.KarteiBL.GetDialogInfo().Tabelle).FilePath
        End If

        If gcfPath.IsEmpty Then
            gcfPath = Me.KarteiBL.Gcf.GetGcfPath()
        End If

        Dim fi As New FileInfo(gcfPath)

        Return fi
    End Function

    Private Function GetDefaultPath() As String
        Dim _defaultPath As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DefaultPath)

        ' A value that is neither UNC nor holds a drive is taken as relative to that file's
        ' folder, e.g. "Docs" with C:\Proj\a.gcf gives C:\Proj\Docs, or C:\Proj when that folder
        ' does not exist.
        If _
             Not _
             _defaultPath.StartsWithIC("\\") AndAlso
             Not _defaultPath.ContainsIC(":\") _
        Then

            Dim fi As FileInfo = GetSelectionFileInfo()
            _defaultPath = System.IO.Path.Combine(fi.DirectoryName, _defaultPath)

            If Not Directory.Exists(_defaultPath) Then _defaultPath = fi.DirectoryName


        End If

        ' The trailing backslash lets names be appended directly and lets SelectFile strip the
        ' folder by its length.
        If Not _defaultPath.EndsWith("\") Then _defaultPath &= "\"

        Return _defaultPath

    End Function

    Private Function SelectFile() As String

        Try

            With Me.DlgOpenFile
                Dim ret As String

                .InitialDirectory = _defaultPath
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ret = .FileName

                    If ret = "" Then Return ""

                    ' Files inside the default folder come back relative to it, compared
                    ' case-insensitively, e.g. C:\Proj\Docs\sub\x.pdf becomes sub\x.pdf.
                    If ret.StartsWithIC(_defaultPath) Then
                        ret = ret.Substring(_defaultPath.Length)
                        Return ret

                    Else
                        Return ret
                    End If

                End If
            End With

            Return ""

        Catch ex As Exception
            Info.Message.Show(ex)
            Return ""
        End Try

    End Function

    Private Sub TryToCreateExecuteImage()
        Try

            ' The file's own 32-pixel icon is used only when an associated program exists; on any
            ' error the button is hidden.
            If TryGetExecutable() Then
                Me.TxtBox.ButtonsRight(1).Appearance.Image = ImageHelper.GetFileImage(Me._file, ImageHelper.ImageSize.Size32)
            Else
                Me.TxtBox.ButtonsRight(1).Appearance.Image = Me._standardIcon
            End If

        Catch ex As Exception
            Info.Message.Show(ex)
            Me.TxtBox.ButtonsRight(1).Visible = False
        End Try
    End Sub

    Private Function TryGetExecutable() As Boolean
        Dim execFilePath As String = Win32API.FindExecutable(Me._file)

        Return System.IO.File.Exists(execFilePath)
    End Function

    Private Sub LaunchFile()

        Try

            ' TabFileHandler sets result when it has handled the file; only otherwise is the file
            ' opened with the shell's default program.
            If Regexp.IsHyperLink(Me.Text) Then
                Process.Start(Me.Text)
            Else

                Dim result As Boolean = False

                Tools.TabFileHandler(Me._file, result)

                If Not result Then
                    Process.Start(Me._file)
                End If

            End If

        Catch ex As Exception
            Info.Message.Show(ex)
        End Try


    End Sub

#End Region


End Class
End Namespace
