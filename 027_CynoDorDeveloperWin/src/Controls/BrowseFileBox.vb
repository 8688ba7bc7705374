' Extends the base browse box with an extra right-hand editor button that opens the file or
' hyperlink typed into the text box, and adds a list entry that starts a file dialog. The
' constructor resolves a default directory once. Each text change resolves the text as a
' hyperlink, an existing absolute path, or a path relative to that directory. The result is stored
' in _file, and the button is shown only when a target exists. Clicking the button passes _file to
' the tab-file handler first and otherwise to the shell.
Imports System.Resources
Imports Infragistics.Win.UltraWinEditors
Imports Microsoft.Win32
Imports CynoDor.ApplicationInfoDev
Imports CynoDor.Fehler
Imports CynoDor.Contracts.Developer
Imports CynoDor.Win.Controls

Namespace Controls
''' <summary>
'''  Klasse für die Browsebox, wenn der Datentyp care(11) im KA-Datenausweis verwendet wird.
'''  Das Control besitzt 4 Button:<br/>
'''   - Zum Aufruf eines Datenauweises<br/> 
'''   - Zum Aufruf der Einschränkungsmaske<br/>
'''   - Beim Datentyp File auch ein Button zum Finden einer Datei<br/>
'''   - Beim Datentyp File ein Button zum Aufruf der Datei, falls möglich.
'''  Wird ein Datenausweis aufgerufen, so wird die Verbindung zum Control über den 
'''  Datensatzzeiger hergestellt.
''' </summary>
''' <remarks></remarks>

Friend Class BrowseFileBox
    Inherits BrowseBox

    ''' <summary>
    ''' Full path or hyperlink that the launch button acts on; empty when the text resolves to no
    ''' existing file.
    ''' </summary>
    Private _file As String
    ''' <summary>
    ''' Always ends in a backslash, so Txt1TextChanged2 can append relative text directly and
    ''' SelectFile can strip it as a prefix.
    ''' </summary>
    Private _defaultPath As String
    ''' <summary>
    ''' Fallback image for the launch button when no associated executable is found.
    ''' </summary>
    Private _standardIcon As Image
    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            InitializeComponent()
            InitializeControl2()
        Catch ex As System.Exception
            ' Construction failures are rethrown wrapped together with the control info.
            Throw (New DeveloperException(CtlInfo, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Initialisierung von Eigenschaften des Controls die über die Basisklasse hinausgehen.
    ''' Das BrowseFileBox-Control hat einen Button mehr als die Basis.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeControl2()
        ' All later code addresses this added button as ButtonsRight(1).
        Dim btnFile As New EditorButton
        Dim imageList As ImageList = ButtonImageListProvider.GetImageList()
        _standardIcon = imageList.Images(10)
        TxtBox.ButtonsRight.Add(btnFile)
        ' Stays hidden until Txt1TextChanged2 finds an existing file or a hyperlink.
        TxtBox.ButtonsRight(1).Visible = False

        'Im Modus "Datei bearbeiten" Schaltfläche mit Standardsymbol versehen
        TxtBox.ButtonsRight(1).Appearance.Image = _standardIcon
        ' Computed once here, so later changes of selection or table do not update it.
        _defaultPath = GetDefaultPath()
    End Sub

    Private Sub BrowseFileBoxButtonClicked(sender As Object, e As EditorButtonEventArgs) Handles Me.Txt1ButtonClick
        Try
            ' Only the launch button is acted on here; other buttons are left to the base class.
            If e.Button Is TxtBox.ButtonsRight(1) Then
                LaunchFile()
            End If
        Catch ex As System.Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub BrowseFileBoxValuesAdded() Handles Me.Lst1ValuesAdded
        Try
            ' Appends the file-selection entry that Lst1SelectedIndexChanged2 recognises by its
            ' text.
            LstBox.Items.Add(Resources.DLG_0311)
        Catch ex As System.Exception
            Message.Show(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Tritt ein, wenn die Listen-Box ausgewählt wird. Ist der
    ''' Eintrag "Datei ausw&auml;hlen..." gefunden worden wird die
    ''' Dateiauswahl gestartet.
    ''' </summary>
    ''' <param name="handled"></param>
    ''' <remarks></remarks>
    Private Sub Lst1SelectedIndexChanged2(ByRef handled As Boolean) Handles Me.Lst1SelectedIndexChanged
        Try
            ' The entry is matched by its displayed text, not by its index.
            If CStr(LstBox.SelectedItem) = Resources.DLG_0311 Then
                Dim imagePath As String = TxtBox.Text
                TxtBox.Text = SelectFile()
                ' A cancelled or failed dialog returns an empty string, so the previous text is
                ' restored; each assignment raises the text-changed handler again.
                If TxtBox.Text = "" Then
                    TxtBox.Text = imagePath
                End If
                ' Tells the base class that this selection has been consumed.
                handled = True
            Else
                handled = False
            End If
        Catch ex As System.Exception
            Message.Show(ex)
        End Try

    End Sub

    Private Sub Txt1TextChanged2() Handles Me.Txt1TextChanged
        Try
            Dim file As String = TxtBox.Text

            ' Hyperlinks skip the file checks and get the hyperlink icon instead of a program
            ' icon.
            If [Shared].Tools.Regexp.IsHyperLink(file) Then
                _file = file
                TxtBox.ButtonsRight(1).Visible = True
                TxtBox.ButtonsRight(1).Appearance.Image = Resource.GetResourceIcon("CynoDor.Hyperlink.ico").ToBitmap()
                Return
            End If

            ' Example: with _defaultPath "C:\Data\" and text "a.txt", the second branch tests
            ' "C:\Data\a.txt".
            If [Shared].Tools.Regexp.IsRegularPath(file) AndAlso IO.File.Exists(file) Then
                _file = TxtBox.Text
            ElseIf IO.File.Exists(_defaultPath & file) Then
                _file = _defaultPath & TxtBox.Text
            Else
                _file = ""
            End If
            ' When nothing resolved, _file is empty, File.Exists returns False, and the button is
            ' hidden.
            If IO.File.Exists(_file) Then
                TxtBox.ButtonsRight(1).Visible = True
                TryToCreateExecuteImage()
            Else
                TxtBox.ButtonsRight(1).Visible = False
            End If
        Catch ex As System.Exception
            Message.Show(ex)
        End Try

    End Sub

    Private Function GetSelectionFileInfo() As IO.FileInfo
        Dim path As String
        ' Uses the base table of a non-empty selection, otherwise the dialog's table; if that path
        ' is empty, the GCF path is used.
        If KarteiBL.DataGIS.Selection.RowCount > 0 Then
            Dim key = KarteiBL.DataGIS.Selection.BaseTableName
            path = KarteiBL.DataGIS.Table(key).FilePath
        Else
            path = KarteiBL.DataGIS.Table(KarteiBL.GetDialogInfo.Tabelle).FilePath
        End If
        If path.IsEmpty Then
            path = KarteiBL.Gcf.GetGCFPath()
        End If
        Return New IO.FileInfo(path)
    End Function

    Private Function GetDefaultPath() As String
        Dim defaultPath As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Default_Path)
        ' Only values that are neither UNC nor drive paths are combined with the table's
        ' directory. Example: "Docs" with table file "C:\A\t.dat" becomes "C:\A\Docs\", or "C:\A\"
        ' if that directory is missing.
        If Not defaultPath.StartsWithIC("\\") AndAlso Not defaultPath.ContainsIC(":\") Then
            Dim fi = GetSelectionFileInfo()
            defaultPath = IO.Path.Combine(fi.DirectoryName, defaultPath)
            If Not IO.Directory.Exists(defaultPath) Then
                defaultPath = fi.DirectoryName
            End If
        End If
        If Not defaultPath.EndsWith("\") Then
            defaultPath &= "\"
        End If
        Return defaultPath
    End Function

    Private Function SelectFile() As String
        Try
            With DlgOpenFile
                .InitialDirectory = _defaultPath

                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim f As String = .FileName
                    If f = "" Then
                        Return ""
                    ElseIf f.StartsWithIC(_defaultPath) Then
                        Return f.Substring(_defaultPath.Length)
                    Else
                        Return f
                    End If
                Else
                    Return ""
                End If
            End With
        Catch ex As System.Exception
            Message.Show(ex)
            ' Returning an empty string makes the caller keep the old text.
            Return ""
        End Try
    End Function

    Private Sub TryToCreateExecuteImage()

        Try
            ' Shows the icon of the file itself when FindExecutable yields an existing program;
            ' otherwise the standard icon is used.
            If TryGetExecutable() Then
                TxtBox.ButtonsRight(1).Appearance.Image = ImageHelper.GetFileImage(_file, ImageHelper.ImageSize.Size32)
            Else
                TxtBox.ButtonsRight(1).Appearance.Image = _standardIcon
            End If
        Catch ex As System.Exception
            Message.Show(ex)
            ' If the icon cannot be set, the button is hidden rather than left with a broken
            ' image.
            TxtBox.ButtonsRight(1).Visible = False
        End Try
    End Sub

    Private Function TryGetExecutable() As Boolean
        Dim executable As String = [Shared].Tools.Win32API.FindExecutable(_file)
        Return IO.File.Exists(executable)
    End Function

    Private Sub LaunchFile()
        Try
            ' Tests the control's Text rather than _file.
            If [Shared].Tools.Regexp.IsHyperLink(Me.Text) Then
                Process.Start(Me.Text)
                Return
            End If
            Dim xmlHandled As Boolean = False
            ' The tab-file handler may claim the file through xmlHandled; only unclaimed files are
            ' opened by Process.Start with their associated program.
            Tools.TabFileHandler(_file, xmlHandled)

            If xmlHandled = True Then Exit Sub
            Process.Start(_file)
        Catch ex As System.Exception
            Message.Show(ex)
        End Try
    End Sub

End Class
End Namespace
