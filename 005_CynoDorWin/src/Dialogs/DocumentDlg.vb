' Edits one row of a DataView in a dialog where column 1 holds a path to a file, a folder or a
' hyperlink, and most other columns get generated editor controls. Load runs InitializeControls,
' which lays out the panel through InitializeMainPanel, sorts the stored path into a type and,
' once _isInitialized is set, calls InitializeNewFile. InitializeNewFile is rerun whenever the
' path or the chosen radio button changes, and it rebuilds the icon, preview picture, launch label
' and tooltips. Generated controls are collected through pnlMain.ControlAdded and found again by
' their Tag, which holds the column name, when OK runs EditRow to write values back. Delete sets
' DeleteItem and closes the dialog with OK, and the row itself is not touched here.
Imports System.ComponentModel
Imports System.Threading
Imports CynoDor.Shared.Tools
Imports CynoDor.Shared.Tools.InOut
Imports CynoDor.Win.Controls
Imports CynoDor.Win.Fehler
Imports Message = CynoDor.Win.Fehler.Message


Namespace Dialogs
''' <summary>
''' Form that shows one row for editing. Callers pass the row through DocumentData and read
''' DeleteItem after the dialog closes.
''' </summary>
Public Class DocumentDLG
    Inherits BaseDLG

    ''' <summary>
    ''' Input for one dialog session. DTTableView and Index pick the row, and the table must have at
    ''' least three columns.
    ''' </summary>
    Public Structure DocumentData
        Dim Caption As String
        ''' <summary>
        ''' Base folder for the row. Relative paths in column 1 are resolved against it, and browsed
        ''' paths under it are stored relative to it.
        ''' </summary>
        Dim Path As String
        Dim Title As String
        ''' <summary>
        ''' When set, the delete panel is hidden and the path box starts empty.
        ''' </summary>
        Dim IsNew As Boolean
        ''' <summary>
        ''' Row position within DTTableView. It is read and written through DTTableView(Index).
        ''' </summary>
        Dim Index As Integer
        ''' <summary>
        ''' Combined with DTTableView.AllowEdit: if either is False, the whole dialog becomes
        ''' read-only.
        ''' </summary>
        Dim AllowEdits As Boolean
        Dim DTTableView As DataView
        ''' <summary>
        ''' Combined with DTTableView.AllowDelete: if either is False, the delete panel is hidden.
        ''' </summary>
        Dim AllowDelete As Boolean
    End Structure

    ''' <summary>
    ''' Called with the absolute path before a file is launched. A handler sets handled to True to
    ''' stop the fallback Process.Start.
    ''' </summary>
    Public Delegate Sub TabFileHandlerDelegate (fileName As String, ByRef handled As Boolean)
    ''' <summary>
    ''' Raised from a TextBox's Validating event with the row view and the column name from the
    ''' box's Tag. A subscriber can set e.Cancel to keep focus in the box.
    ''' </summary>
    Event ValidateTextBox(ByRef t As TextBox, e As CancelEventArgs, ByRef dTableView As DataView, dataColumn As String)
    ''' <summary>
    ''' Raised the same way for generated CheckBoxes.
    ''' </summary>
    Event ValidateCheckBox(ByRef c As CheckBox, e As CancelEventArgs, ByRef dTableView As DataView, dataColumn As String)

    ''' <summary>
    ''' Names of columns that get no generated control. The constructor stores the caller's list
    ''' itself, and InitializeMainPanel adds the primary key name to that same list.
    ''' </summary>
    ReadOnly _protectedColumns As New List(Of String)

    Private _docData As DocumentData
    Private _deleteItem As Boolean
    ''' <summary>
    ''' Used only for MeasureString when sizing the label column.
    ''' </summary>
    Private _graphics As Drawing.Graphics
    Private _defaultIcon As Drawing.Icon
    ''' <summary>
    ''' Set in InitializeControls before any controls are generated. It decides whether those
    ''' controls are editable and whether their Validating handlers are attached.
    ''' </summary>
    Private _readOnly As Boolean
    Private ReadOnly _tabFileHandler As TabFileHandlerDelegate
    ''' <summary>
    ''' Current path state: Typ (file, folder, hyperlink or Unknow2) and FullName (the absolute
    ''' path). It is rewritten by InitializeNewFile, SetDocumentTyp and the Browse handler.
    ''' </summary>
    Private _doc As FileTypeProps
    ''' <summary>
    ''' Width of the widest of the three radio buttons. It is used to place the launch icon to their
    ''' right.
    ''' </summary>
    Private _longestRadiobutton As Int32
    ''' <summary>
    ''' Height divided by width of the previewed image, computed in SetBoxSize.
    ''' </summary>
    Private _factor As [Double]
    ''' <summary>
    ''' True once the current picture has passed the size check in TryToLoadPicture. Browsing resets
    ''' it so the next picture is checked again.
    ''' </summary>
    Private _isPictureInitialized As Boolean
    ''' <summary>
    ''' Stays False while InitializeControls sets the radio buttons. This stops the CheckedChanged
    ''' handlers from calling InitializeNewFile before the layout is finished.
    ''' </summary>
    Private _isInitialized As Boolean
    ''' <summary>
    ''' Form size taken at the start of InitializeControls. Browsing restores it before the preview
    ''' is rebuilt.
    ''' </summary>
    Private _size As Drawing.Size
    ''' <summary>
    ''' Set by TryToLoadPicture. PnlPreviewResize rescales the preview only when it is True.
    ''' </summary>
    Private _resizeImageAllowed As Boolean
    ''' <summary>
    ''' Column that is compared case-insensitively and skipped when the extra rows are generated.
    ''' </summary>
    ReadOnly _gisKeyColName As String
    ''' <summary>
    ''' Filled by PnlMainControlAdded and searched by EditRow through GetControl.
    ''' </summary>
    Private _editableControls As List(Of Control)

    ''' <summary>
    ''' Constructor with no row data. InitializeControls reads _docData, so a dialog built this way
    ''' has no row to show.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Stores the arguments for InitializeControls, which runs on Load. No controls are built here.
    ''' </summary>
    Public Sub New(docData As DocumentData, tabFileHandler As TabFileHandlerDelegate, protectedColumns As List(Of String), gisKeyColName As String)
        InitializeComponent()
        _protectedColumns = protectedColumns
        _gisKeyColName = gisKeyColName
        _docData = docData
        _tabFileHandler = tabFileHandler
    End Sub

    ''' <summary>
    ''' Creates the Graphics used to measure label text. InitializeMainPanel creates one itself if
    ''' the handle did not exist yet.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)

        If Not DesignMode Then
            _graphics = CreateGraphics()
        End If
    End Sub

    ''' <summary>
    ''' Builds every control before the form is centered, so centering uses the final size.
    ''' </summary>
    Protected Overridable Sub DocumentDLGLoad(sender As Object, e As EventArgs) Handles Me.Load
        InitializeControls()
        CenterToScreen()
    End Sub

    ''' <summary>
    ''' The DataTable behind the edited view.
    ''' </summary>
    Friend ReadOnly Property Data2 As DataTable
        Get
            Return _docData.DTTableView.Table
        End Get
    End Property

    Public ReadOnly Property DeleteItem As [Boolean]
        Get
            Return _deleteItem
        End Get
    End Property

    ''' <summary>
    ''' Can be Nothing until the first editable control is added to pnlMain.
    ''' </summary>
    Public ReadOnly Property EditableControls As List(Of Control)
        Get
            Return _editableControls
        End Get
    End Property

    ''' <summary>
    ''' Passes straight through to the help button.
    ''' </summary>
    Public Property HelpDirectory As [String]
        Get
            Return btnHelp.HelpDirectory
        End Get
        Set(value As [String])
            btnHelp.HelpDirectory = value
        End Set
    End Property

    Public Property HelpVersion As [Int32]
        Get
            Return btnHelp.Version
        End Get
        Set(value As [Int32])
            btnHelp.Version = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the dialog title, read-only state and type radio button from the row. It then shows the
    ''' path preview unless the path is empty.
    ''' </summary>
    Private Sub InitializeControls()
        ' Both the form and the button panel resize the scroll panel, so it keeps filling the
        ' space above the buttons.
        AddHandler Resize, AddressOf PnlMain2Resize
        AddHandler pnlButtons.Resize, AddressOf PnlMain2Resize
        _size = Size
        ' This title is replaced a few lines below by the caption text.
        Text = " " + _docData.Title

        ' In read-only mode the path box gets no Validating handler.
        If Not _docData.AllowEdits OrElse Not _docData.DTTableView.AllowEdit Then
            _readOnly = True
        Else
            AddHandler txtFile.Validating, AddressOf TextBoxValidating
        End If

        _defaultIcon = Resources.Resources.CynoDor_ico
       
        ' The caption is cut at its first "(", and the text before it is kept as is. For example,
        ' "Documents (12)" becomes "Documents " with the trailing space. A caption that starts
        ' with "(" has i = 0 and is kept whole.
        Dim i As Integer = _docData.Caption.IndexOf("(")
        If i > 0 Then
            Text = _docData.Caption.Remove(i)
        Else
            Text = _docData.Caption
        End If

        ' Column 1 holds the path and the layout loops expect later columns, so fewer than three
        ' columns stops loading with an exception.
        If _docData.DTTableView.Table.Columns.Count < 3 Then
            Throw New InvalidOperationException(Resources.Resources.ERR_0072)
        End If
        InitializeMainPanel()

        ' The Tag holds the column name, so the path box follows the same Tag-to-column rule as
        ' the generated controls.
        txtFile.Tag = _docData.DTTableView.Table.Columns(1).ColumnName

        If _readOnly Then
            txtFile.ReadOnly = True
            BtnBrowse.Enabled = False
            pnlOK.Visible = False
            pnlDelete.Visible = False
            RbtFile.Enabled = False
            RbtFolder.Enabled = False
            RbtLink.Enabled = False
        End If

        ' A new row shows an empty path and cannot be deleted.
        If _docData.IsNew Then
            pnlDelete.Visible = False
            txtFile.Text = ""
        Else
            txtFile.Text = _docData.DTTableView(_docData.Index).Item(1).ToString()
        End If

        If Not _docData.AllowDelete OrElse Not _docData.DTTableView.AllowDelete Then
            pnlDelete.Visible = False
        End If

        ' Unknow2 is the starting type. GetFileType or the radio button handlers replace it below.
        _doc.Typ = FileTypeProps.Type.Unknow2

        Dim str As [String] = txtFile.Text

        ' For an empty path, File is the default type. Checking RbtFile can run the CheckedChanged
        ' handler, but InitializeNewFile is skipped there because _isInitialized is still False.
        If str.IsEmpty() Then
            RbtFile.Checked = True
            _doc.Typ = FileTypeProps.Type.File
            Icon = _defaultIcon
        Else
            ' The stored relative path is made absolute before its type is found. Checking a radio
            ' button here can also run SetDocumentTyp, which sets _doc.Typ from the checked
            ' button.
            str = GetAbsolutePath(str)
            _doc = GetFileType(str)
            Select Case _doc.Typ
                Case FileTypeProps.Type.File
                    RbtFile.Checked = True
                Case FileTypeProps.Type.Folder
                    RbtFolder.Checked = True
                Case FileTypeProps.Type.Hyperlink
                    RbtLink.Checked = True
                Case FileTypeProps.Type.Unknow2
                    RbtFile.Checked = True
            End Select
        End If

        ' From here on, radio button changes refresh the preview directly.
        _isInitialized = True

        ' str is the absolute path here, so this tests for a non-empty stored path.
        If str <> "" Then
            InitializeNewFile()
        Else
            lblExecute.Visible = False
            picIcon.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Lays out pnlMain: sizes the label column, grows the dialog by one 24-pixel row per extra
    ''' column, and adds a label and an editor for each column from 2 to Count - 2 that is not
    ''' protected and not the GIS key column.
    ''' </summary>
    Private Sub InitializeMainPanel()
        If IsNothing(_graphics) Then
            _graphics = CreateGraphics()
        End If

        ' Only columns up to Count - 2 are visited. With 5 columns, columnCount is 3, so columns 1
        ' to 3 are measured and columns 2 to 3 get controls. Column 0 and the last column are
        ' never shown.
        Dim columnCount As Integer = _docData.DTTableView.Table.Columns.Count - 2
        Dim primaryKey As String
        ' The first primary key column is added to the protected list so it never gets an editor.
        If _docData.DTTableView.Table.PrimaryKey IsNot Nothing AndAlso _docData.DTTableView.Table.PrimaryKey.Length > 0 Then
            primaryKey = _docData.DTTableView.Table.PrimaryKey(0).ColumnName
            If Not _protectedColumns.Contains(primaryKey) Then
                _protectedColumns.Add(primaryKey)
            End If
        End If

        ' The three captions lblFile can show, one for each radio button. Measuring all three lets
        ' the label column fit any of them.
        Dim myFileCaptions As [String]() = New [String](2) {}
        myFileCaptions(0) = Resources.Resources.DLG_0279
        myFileCaptions(1) = Resources.Resources.DLG_0278
        myFileCaptions(2) = Resources.Resources.DLG_0336

        Dim k As Integer
        Dim maxLenColName As Integer
        Dim i As Integer
        For i = 1 To columnCount
            If Not _protectedColumns.Contains(_docData.DTTableView.Table.Columns(i).ColumnName) Then
                Dim strLen As Integer
                Dim kk As Integer
                ' Column 1 is measured by the three path captions. The other columns are measured
                ' by their ColumnName, and the widest text decides the width.
                If i = 1 Then
                    For r As Integer = 1 To myFileCaptions.Length
                        kk = CInt(_graphics.MeasureString(myFileCaptions(r - 1), lblFile.Font).Width)
                        If kk > strLen Then
                            strLen = kk
                        End If
                    Next
                Else
                    strLen = CInt(_graphics.MeasureString(_docData.DTTableView.Table.Columns(i).ColumnName, lblFile.Font).Width)
                End If
                If strLen > maxLenColName Then
                    maxLenColName = strLen
                End If
            End If
        Next

        ' Six pixels of padding are added to the widest text. For example, widest text 84 gives a
        ' label width of 90.
        Dim maxStringlen As Integer = maxLenColName + 6

        Dim myWidth As Integer
        myWidth = RbtFile.Width
        If RbtFolder.Width > myWidth Then
            myWidth = RbtFolder.Width
        End If
        If RbtLink.Width > myWidth Then
            myWidth = RbtLink.Width
        End If
        _longestRadiobutton = myWidth

        ' The minimum height grows by 24 pixels for each column beyond two that is not protected.
        ' For example, 6 columns with 1 protected gives (6 - 2 - 1) × 24 = 72 extra pixels. The
        ' maximum height allows 2000 pixels more than that.
        Dim dlgSize As Drawing.Size = MinimumSize
        i = 2
        Dim dHeight As Integer = 24
        dlgSize.Height += (_docData.DTTableView.Table.Columns.Count - 2 - _protectedColumns.Count)*dHeight
        MinimumSize = dlgSize

        Dim maxSize As Drawing.Size = dlgSize
        maxSize.Height = dlgSize.Height + 2000
        MaximumSize = maxSize

        ' The main panel grows by the same amount as the minimum height, so the generated rows fit
        ' inside it.
        pnlMain.Height += (_docData.DTTableView.Table.Columns.Count - 2 - _protectedColumns.Count)*dHeight

        lblFile.Width = maxStringlen
        txtFile.Left = lblFile.Right
        ' i is still 2 here, so the path row sits at 24 × 3 = 72 pixels.
        txtFile.Top = dHeight*(i + 1)

        ' Editors end 30 pixels before the panel's right edge, and the Browse button takes the
        ' last part of that width.
        Dim txtFileWidth As Integer = pnlMain.Width - lblFile.Right - 30

        txtFile.Width = txtFileWidth - BtnBrowse.Width
        lblFile.Top = txtFile.Top

        BtnBrowse.Left = lblFile.Right + txtFileWidth - BtnBrowse.Width
        BtnBrowse.Top = txtFile.Top - 1

        RbtFile.Left = lblFile.Right
        RbtFolder.Left = lblFile.Right
        RbtLink.Left = lblFile.Right

        ' z counts the rows that have been placed. Row z sits at 24 × (z + 2), so the first extra
        ' row is at 96 pixels, the next at 120, and so on.
        Dim z As Integer = 2
        'initialize text box and label for other columns (caption)

        For i = 2 To columnCount
            ' The GIS key column and protected columns get neither a label nor an editor, and z is
            ' not advanced for them.
            If _docData.DTTableView.Table.Columns(i).ColumnName.ToLower() <> _gisKeyColName.ToLower() _
            AndAlso Not _protectedColumns.Contains(_docData.DTTableView.Table.Columns(i).ColumnName.ToString()) Then

                Dim lbl As New Label()
                lbl.Name = "Label" + i.ToString()
                lbl.Top = dHeight*(z + 2)
                lbl.Left = 8
                lbl.Width = lblFile.Width
                lbl.Text = _docData.DTTableView.Table.Columns(i).Caption
                lbl.TabStop = False
                lbl.TextAlign = ContentAlignment.MiddleLeft
                lbl.Height = 20
                pnlMain.Controls.Add(lbl)
                lbl.BringToFront()

                ' A subclass can supply its own editor through AddCustomControl. If it leaves
                ' newControl as Nothing, the editor is chosen by the column's data type.
                Dim newControl As Control = Nothing
                AddCustomControl(newControl, _docData.DTTableView.Table.Columns(i))

                If newControl Is Nothing Then
                    Select Case _docData.DTTableView.Table.Columns(i).DataType.FullName
                        Case GetType(Boolean).FullName
                            AddCheckBox(i, k, dHeight, z)
                        Case GetType(DateTime).FullName
                            AddDateTimePicker(i, k, dHeight, z)
                        Case Else
                            AddTextBox(i, k, dHeight, z)
                    End Select
                Else
                    ' Tag and Name are set before the control is added, because
                    ' PnlMainControlAdded only registers controls whose Name starts with
                    ' "CustomControl", and EditRow finds them by Tag.
                    newControl.Tag = _docData.DTTableView.Table.Columns(i).ColumnName
                    newControl.Name = "CustomControl" + i.ToString()
                    newControl.Top = dHeight*(z + 2)
                    newControl.Left = txtFile.Left
                    newControl.Width = pnlMain.Width - lblFile.Right - 30
                    newControl.Anchor = txtFile.Anchor
                    pnlMain.Controls.Add(newControl)
                    ' k is shared with the Add* helpers, so tab order rises one step per editor
                    ' after the Browse button.
                    k += 1
                    newControl.TabIndex = BtnBrowse.TabIndex + k
                    With _docData.DTTableView(_docData.Index)
                        If .Item(i) Is DBNull.Value Then
                            newControl.Text = ""
                        Else
                            newControl.Text = .Item(i).ToString()
                        End If
                    End With
                    newControl.BringToFront()
                End If
                ' z advances only for columns that were shown, so hidden columns leave no gaps
                ' between rows.
                z += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hook for derived dialogs. Setting ctl to a control replaces the default editor for col, and
    ''' the base class then places it, loads its Text from the row and registers it.
    ''' </summary>
    Protected Overridable Sub AddCustomControl(ByRef ctl As Control, col As DataColumn)
    End Sub

    ''' <summary>
    ''' Adds an editor for column i at row pos. ii is the shared tab counter, and yShift is the row
    ''' height.
    ''' </summary>
    Private Sub AddCheckBox(i As Int32, ByRef ii As Int32, yShift As Int32, pos As Int32)
        Dim cb As New CheckBox()
        ' The Tag carries the column name so EditRow can write the checked state back to that
        ' column.
        cb.Tag = _docData.DTTableView.Table.Columns(i).ColumnName
        cb.Name = "CheckBox" + i.ToString()
        cb.Top = yShift*(pos + 2)
        cb.Left = txtFile.Left
        cb.Width = 20
        cb.Height = 20
        cb.TextAlign = ContentAlignment.MiddleCenter
        cb.Text = ""
        ' In read-only mode the box is disabled and gets no Validating handler.
        cb.Enabled = Not _readOnly
        If Not _readOnly Then
            AddHandler cb.Validating, AddressOf CheckBoxValidating
        End If
        pnlMain.Controls.Add(cb)
        cb.TabStop = True
        ii += 1
        cb.TabIndex = BtnBrowse.TabIndex + ii
        ' An empty (DBNull) value leaves the box unchecked.
        cb.Checked = _docData.DTTableView(_docData.Index).Item(i) IsNot DBNull.Value AndAlso CBool(_docData.DTTableView(_docData.Index).Item(i))
        cb.BringToFront()
    End Sub

    ''' <summary>
    ''' Adds a date editor for column i at row pos and fills it from the row.
    ''' </summary>
    Private Sub AddDateTimePicker(i As Int32, ByRef ii As Int32, yShift As Int32, pos As Int32)
        Dim dtp As New DateTimePicker()
        dtp.Tag = _docData.DTTableView.Table.Columns(i).ColumnName
        dtp.Name = "DateTimePicker" + i.ToString()
        dtp.Top = yShift*(pos + 2)
        dtp.Left = txtFile.Left
        dtp.Width = pnlMain.Width - lblFile.Right - 30
        dtp.Anchor = txtFile.Anchor
        ' Editable pickers show up-down spin buttons.
        dtp.ShowUpDown = Not _readOnly
        ' TextBoxValidating raises ValidateTextBox only for TextBox senders, so this picker's
        ' Validating does not raise it.
        If Not _readOnly Then
            AddHandler dtp.Validating, AddressOf TextBoxValidating
        End If
        pnlMain.Controls.Add(dtp)
        ii += 1
        dtp.TabIndex = BtnBrowse.TabIndex + ii
        With _docData.DTTableView(_docData.Index)
            If .Item(i) Is DBNull.Value Then
                dtp.Text = ""
                ' The picker shows today's date here; the empty box keeps the field empty on OK.
                dtp.ShowCheckBox = True
                dtp.Checked = False
            Else
                dtp.Text = .Item(i).ToString()
            End If
        End With
        dtp.BringToFront()
    End Sub

    ''' <summary>
    ''' Adds a text editor for column i at row pos and fills it from the row. DBNull becomes an
    ''' empty box.
    ''' </summary>
    Private Sub AddTextBox(i As Int32, ByRef ii As Int32, yShift As Int32, pos As Int32)
        Dim tb As New TextBox()
        tb.Tag = _docData.DTTableView.Table.Columns(i).ColumnName
        tb.Name = "TextBox" + i.ToString()
        tb.Top = yShift*(pos + 2)
        tb.Left = txtFile.Left
        tb.Width = pnlMain.Width - lblFile.Right - 30
        tb.Anchor = txtFile.Anchor
        tb.ReadOnly = _readOnly

        ' Only string columns copy the column's MaxLength onto the box.
        If _docData.DTTableView.Table.Columns(i).DataType.FullName = GetType(String).FullName Then
            tb.MaxLength = _docData.DTTableView.Table.Columns(i).MaxLength
        End If

        If Not _readOnly Then
            AddHandler tb.Validating, AddressOf TextBoxValidating
        End If

        pnlMain.Controls.Add(tb)
        ii += 1
        tb.TabIndex = BtnBrowse.TabIndex + ii

        With _docData.DTTableView(_docData.Index)
            If .Item(i) Is DBNull.Value Then
                tb.Text = ""
            Else
                tb.Text = .Item(i).ToString()
            End If
        End With
        tb.BringToFront()
    End Sub

    ''' <summary>
    ''' Refreshes everything that depends on the path: _doc.FullName, the preview picture, the
    ''' launch icon and label, the form icon and the tooltips.
    ''' </summary>
    Private Sub InitializeNewFile()
        If txtFile.Text <> "" Then
            _doc.FullName = GetAbsolutePath(txtFile.Text)
        Else
            _doc.FullName = ""
        End If

        ' The old preview is hidden and cleared first. Without this, a picture from a previous
        ' file could remain while a non-image path is shown.
        If lblExecute IsNot Nothing Then
            lblExecute.Visible = False
        End If

        If picBox IsNot Nothing Then
            picBox.Visible = False
            picBox.Image = Nothing
        End If

        ' The picture is loaded before the launch label is built. The label code reads
        ' picBox.Image to decide whether the icon and label should stay hidden behind a preview.
        If _doc.Typ = FileTypeProps.Type.File Then
            TryToLoadPicture(_doc)
        End If

        TryToCreateExecuteLabel(_doc)
        SetDialogIcon()
        SetToolTip()
        If _doc.Typ = FileTypeProps.Type.Unknow2 Then
            ' Unknown entries hide the link label and icon.
            lblExecute.Visible = False
            picIcon.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sets tooltips only when _doc.Typ matches the checked radio button. In each case the full
    ''' path, preceded by a line break, is passed as the format argument for the path box's tooltip.
    ''' </summary>
    Private Sub SetToolTip()
        If _doc.Typ = FileTypeProps.Type.File AndAlso RbtFile.Checked Then
            If lblExecute IsNot Nothing Then
                ToolTips.SetToolTip(lblExecute, Resources.Resources.DLG_0243a)
            End If
            ToolTips.SetToolTip(txtFile, [String].Format(Resources.Resources.DLG_0241, System.Environment.NewLine & _doc.FullName))
            If picBox IsNot Nothing Then
                ToolTips.SetToolTip(picBox, Resources.Resources.DLG_0242a)
            End If
            If picIcon IsNot Nothing Then
                ToolTips.SetToolTip(picIcon, Resources.Resources.DLG_0243a)
            End If
        ElseIf _doc.Typ = FileTypeProps.Type.Folder AndAlso RbtFolder.Checked Then
            If lblExecute IsNot Nothing Then
                ToolTips.SetToolTip(lblExecute, Resources.Resources.DLG_0334a)
            End If
            ToolTips.SetToolTip(txtFile, [String].Format(Resources.Resources.DLG_0329, System.Environment.NewLine & _doc.FullName))
            If picIcon IsNot Nothing Then
                ToolTips.SetToolTip(picIcon, Resources.Resources.DLG_0334a)
            End If
        ElseIf _doc.Typ = FileTypeProps.Type.Hyperlink AndAlso RbtLink.Checked Then
            If lblExecute IsNot Nothing Then
                ToolTips.SetToolTip(lblExecute, Resources.Resources.DLG_0335a)
            End If
            ToolTips.SetToolTip(txtFile, [String].Format(Resources.Resources.DLG_0330, System.Environment.NewLine & _doc.FullName))
            If picIcon IsNot Nothing Then
                ToolTips.SetToolTip(picIcon, Resources.Resources.DLG_0335a)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses the form icon from the path type. A missing file or folder is passed to GetFileIcon
    ''' under a placeholder name, a hyperlink icon is used only if the text passes
    ''' Regexp.IsHyperLink, and anything else falls back to the default icon.
    ''' </summary>
    Private Sub SetDialogIcon()
        Dim icon As Drawing.Icon = Nothing
        If txtFile.Text.IsNotEmpty() Then
            If _doc.Typ = FileTypeProps.Type.File Then
                If System.IO.File.Exists(_doc.FullName) Then
                    icon = ImageHelper.GetFileIcon(_doc.FullName)
                Else
                    icon = ImageHelper.GetFileIcon("icon.notfound")
                End If
            ElseIf _doc.Typ = FileTypeProps.Type.Folder Then
                If System.IO.Directory.Exists(_doc.FullName) Then
                    icon = ImageHelper.GetDirectoryIcon()
                Else
                    icon = ImageHelper.GetFileIcon("icon.notfound")
                End If
            ElseIf _doc.Typ = FileTypeProps.Type.Hyperlink AndAlso Regexp.IsHyperLink(_doc.FullName) Then
                icon = ImageHelper.GetHyperlinkIcon()
            End If
        End If

        If icon Is Nothing Then
            icon = _defaultIcon
        End If
        Me.Icon = icon
    End Sub

    ''' <summary>
    ''' Repositions the launch icon and label whenever the preview panel resizes. The picture is
    ''' rescaled only if TryToLoadPicture allowed resizing.
    ''' </summary>
    Private Sub PnlPreviewResize(sender As Object, e As EventArgs) Handles PnlPreview.Resize
        Try
            CheckLblExecuteWidth()
            If _resizeImageAllowed Then
                SetBoxSize()
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the preview picture launches the file the same way the launch label does.
    ''' </summary>
    Private Sub PicBoxClick(sender As Object, e As EventArgs) Handles picBox.Click
        Try
            ExecuteNewThread()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs LaunchFile on a separate single-threaded-apartment thread. Join makes the caller wait
    ''' until the handler and Process.Start have returned.
    ''' </summary>
    Private Sub ExecuteNewThread()
        Dim loadFile As New Thread(AddressOf LaunchFile)
        loadFile.SetApartmentState(ApartmentState.STA)
        loadFile.Start()
        System.Windows.Forms.Application.DoEvents()
        loadFile.Join()
    End Sub

    ''' <summary>
    ''' Offers the path to _tabFileHandler first. Process.Start runs only if no handler is set or
    ''' the handler did not set handled to True.
    ''' </summary>
    Private Sub LaunchFile()
        Dim handled As Boolean = False
        Try
            If _tabFileHandler IsNot Nothing Then
                _tabFileHandler(_doc.FullName, handled)
            End If
            If Not handled Then
                Try
                    Process.Start(_doc.FullName)
                Catch ex As Exception
                    'do nothing, user must choose a program
                End Try
            End If
        Catch ex2 As Exception
            Message.Show(ex2)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit to the path resets the icon and hides every preview. They come back when editing
    ''' ends and TxtFileLostFocus calls InitializeNewFile.
    ''' </summary>
    Private Sub TxtFileTextChanged(sender As Object, e As EventArgs) Handles txtFile.TextChanged
        Try
            Icon = _defaultIcon

            If lblExecute IsNot Nothing Then
                lblExecute.Visible = False
            End If

            If picIcon IsNot Nothing Then
                picIcon.Visible = False
            End If

            If picBox IsNot Nothing Then
                picBox.Visible = False
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on AfterExitEditMode, so the preview is rebuilt once per edit rather than on every
    ''' keystroke.
    ''' </summary>
    Private Sub TxtFileLostFocus(sender As Object, e As EventArgs) Handles txtFile.AfterExitEditMode
        Try
            InitializeNewFile()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub LblExecuteLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblExecute.LinkClicked
        Try
            StartThread()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub


    Private Sub PicIconClick(sender As Object, e As EventArgs) Handles picIcon.Click
        Try
            StartThread()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Launches the current path by type. Files go through ExecuteNewThread and the caller's
    ''' handler. Folders and hyperlinks go straight to Process.Start on the calling thread. Unknow2
    ''' does nothing.
    ''' </summary>
    Private Sub StartThread()
        Select Case _doc.Typ
            Case FileTypeProps.Type.File
                ExecuteNewThread()
            Case FileTypeProps.Type.Folder, FileTypeProps.Type.Hyperlink
                Process.Start(_doc.FullName)
        End Select
    End Sub

    ''' <summary>
    ''' Validating handler shared by the path box and the generated editors. It raises
    ''' ValidateTextBox with the column name taken from the sender's Tag.
    ''' </summary>
    Private Sub TextBoxValidating(sender As Object, e As CancelEventArgs)
        Try
            Dim tb As TextBox = TryCast(sender, TextBox)
            If tb IsNot Nothing Then
                RaiseEvent ValidateTextBox(tb, e, _docData.DTTableView, tb.Tag.ToString())
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' DirectCast assumes the sender is a CheckBox. Any exception, including a failed cast, is
    ''' shown through Message.Show.
    ''' </summary>
    Private Sub CheckBoxValidating(sender As Object, e As CancelEventArgs)
        Try
            Dim cb As CheckBox = DirectCast(sender, CheckBox)
            RaiseEvent ValidateCheckBox(cb, e, _docData.DTTableView, cb.Tag.ToString())
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The scroll panel fills the form height minus the button panel and 45 pixels. For example, a
    ''' 400-pixel form with a 50-pixel button panel gives 305.
    ''' </summary>
    Private Sub PnlMain2Resize(sender As Object, e As EventArgs)
        pnlScroll.Height = Size.Height - pnlButtons.Height - 45
    End Sub

    ''' <summary>
    ''' Reacts only when the button becomes checked. The matching unchecked event from the other
    ''' button is ignored.
    ''' </summary>
    Private Sub RadioButtonFileChanged(sender As Object, e As EventArgs) Handles RbtFile.CheckedChanged
        Try
            If RbtFile.Checked Then
                RadiobuttonSettingsAndInitializations()
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hyperlinks cannot be browsed, so Browse is hidden while the Link button is checked.
    ''' SetTextBoxLength then widens the path box into that space.
    ''' </summary>
    Private Sub RadioButtonLinkChanged(sender As Object, e As EventArgs) Handles RbtLink.CheckedChanged
        Try
            If RbtLink.Checked Then
                BtnBrowse.Visible = False
                RadiobuttonSettingsAndInitializations()
            Else
                BtnBrowse.Visible = True
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub RadioButtonFolderChanged(sender As Object, e As EventArgs) Handles RbtFolder.CheckedChanged
        Try
            If RbtFolder.Checked Then
                RadiobuttonSettingsAndInitializations()
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a file or folder picker starting near the current path. A chosen path is stored
    ''' relative to _docData.Path when it lies under it, and _doc.FullName keeps the absolute path.
    ''' </summary>
    Private Sub BtnBrowseClick(sender As Object, e As EventArgs) Handles BtnBrowse.Click
        Try
            Dim initialPath As String

            If RbtFile.Checked Then
                ' Start-folder fallback, for example with Path "D:\Docs" and text "a\b.pdf": the
                ' combined path is not a folder, so "D:\Docs" is tried next. If that is missing
                ' too, "D:\Docs\a" (the combined path's folder) is used.
                initialPath = System.IO.Path.Combine(_docData.Path, txtFile.Text)

                If Not System.IO.Directory.Exists(initialPath) Then
                    initialPath = _docData.Path
                End If

                If Not System.IO.Directory.Exists(initialPath) Then
                    initialPath = System.IO.Path.GetDirectoryName(System.IO.Path.Combine(_docData.Path, txtFile.Text))
                End If

                OpenFileDialog1.InitialDirectory = initialPath
                OpenFileDialog1.Title = _docData.Title & " - " & Resources.Resources.DLG_0327
                OpenFileDialog1.FileName = System.IO.Path.GetFileName(txtFile.Text)
                If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                    ' Setting the text raises TextChanged, which hides the old preview.
                    ' _isPictureInitialized is cleared so the new file goes through the size check
                    ' again.
                    txtFile.Text = GetRelativePath(OpenFileDialog1.FileName)
                    _doc.FullName = OpenFileDialog1.FileName
                    _isPictureInitialized = False
                Else
                    ' Cancelling the picker leaves the path and preview as they were.
                    Return
                End If

            ElseIf RbtFolder.Checked Then
                initialPath = System.IO.Path.Combine(_docData.Path, txtFile.Text)

                If Not System.IO.Directory.Exists(initialPath) Then
                    initialPath = _docData.Path
                End If

                FolderBrowserDlg.SelectedPath = initialPath
                FolderBrowserDlg.Description = _docData.Title & " - " & Resources.Resources.DLG_0328
                If FolderBrowserDlg.ShowDialog() = DialogResult.OK Then
                    txtFile.Text = GetRelativePath(FolderBrowserDlg.SelectedPath)
                    _doc.FullName = FolderBrowserDlg.SelectedPath
                Else
                    Return
                End If
            End If

            ' The original size is restored before the preview is rebuilt. TryToLoadPicture
            ' compares Height with MinimumSize.Height to decide how to grow the dialog.
            Size = _size
            InitializeNewFile()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then sets DeleteItem and closes with OK. The row is not removed here.
    ''' </summary>
    Private Sub BtnDeleteClick(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            If MessageBox.ShowYesNo(Resources.Resources.DLG_0339) = DialogResult.Yes Then
                _deleteItem = True
                DialogResult = DialogResult.OK
                Close()
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
       
    End Sub

    ''' <summary>
    ''' Writes the edited values into the row.
    ''' </summary>
    Private Sub BtnOKClick(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            EditRow()
        Catch ex As Exception
            Message.Show(ex)
            ' If EditRow throws, DialogResult is set to None so the form does not close with an OK
            ' result.
            DialogResult = DialogResult.None
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all three radio buttons. It updates the type and caption and resizes the path box,
    ''' and it rebuilds the preview only after loading has finished.
    ''' </summary>
    Private Sub RadiobuttonSettingsAndInitializations()
        SetDocumentTyp()
        SetTextBoxLength()
        If _isInitialized Then
            InitializeNewFile()
        End If
    End Sub

    ''' <summary>
    ''' In Link mode the path box extends to the Browse button's right edge. In the other modes it
    ''' stops at the button's left edge.
    ''' </summary>
    Private Sub SetTextBoxLength()
        If RbtLink.Checked Then
            txtFile.Width = BtnBrowse.Right - txtFile.Left
        Else
            txtFile.Width = BtnBrowse.Left - txtFile.Left
        End If
    End Sub

    ''' <summary>
    ''' Centers the launch icon in the space between the widest radio button and the Browse button's
    ''' right edge, and places the label centered 6 pixels below it. For example, txtFile.Left 100,
    ''' BtnBrowse.Right 400, widest radio button 100 and icon width 32 give a shift of 200 and
    ''' picIcon.Left = 100 + 100 + 100 - 16 = 284.
    ''' </summary>
    Private Sub SetLblExAndPicIconLocation()
        Dim myLeftshift As Int32 = BtnBrowse.Right - txtFile.Left - _longestRadiobutton

        picIcon.Left = CInt(txtFile.Left + _longestRadiobutton + myLeftshift*0.5 - picIcon.Width*0.5)
        picIcon.Top = RbtFile.Top

        lblExecute.Left = CInt(picIcon.Left + picIcon.Width()*0.5 - lblExecute.Width()*0.5)
        lblExecute.Top = picIcon.Top + picIcon.Height + 6
    End Sub

    ''' <summary>
    ''' The icon and label are shown only when no preview picture is loaded, so they do not compete
    ''' with the picture.
    ''' </summary>
    Private Sub SetLblExecuteAndPicBoxIconVisibility()
        If picBox.Image Is Nothing Then
            lblExecute.Visible = True
            picIcon.Visible = True
        Else
            lblExecute.Visible = False
            picIcon.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Hides the launch label. If a path is set, it then lets SetLblExecuteAndPicBoxIconVisibility
    ''' decide visibility and moves the icon and label back into place.
    ''' </summary>
    Private Sub CheckLblExecuteWidth()
        lblExecute.Visible = False
        If (lblExecute.Right + 1 > BtnBrowse.Right) OrElse (lblExecute.Left + 1 < (txtFile.Left + _longestRadiobutton)) Then
            lblExecute.Visible = False
        End If
        If Me._doc.FullName <> "" Then
            SetLblExecuteAndPicBoxIconVisibility()
            SetLblExAndPicIconLocation()
        End If
    End Sub

    ''' <summary>
    ''' Keeps hyperlinks, UNC paths (starting with "\\") and paths containing ":\" as they are.
    ''' Anything else is combined with _docData.Path, for example "sub\x.doc" with "D:\Docs" gives
    ''' "D:\Docs\sub\x.doc".
    ''' </summary>
    Private Function GetAbsolutePath(strIn As [String]) As [String]
        If Not Regexp.IsHyperLink(strIn) AndAlso Not strIn.StartsWith("\\") AndAlso InStr(strIn, ":\") <= 0 Then
            strIn = IO.Path.Combine(_docData.Path, strIn)
        End If
        Return strIn
    End Function

    ''' <summary>
    ''' If strIn starts with Path (compared without regard to case) at a folder boundary, that prefix and any leading
    ''' backslashes are removed. For example, "d:\docs\a\b.pdf" with Path "D:\Docs" becomes
    ''' "a\b.pdf".
    ''' </summary>
    Private Function GetRelativePath(strIn As [String]) As [String]
        Dim result As [String]
        ' The folder boundary test stops partial-name matches. For example, "D:\Docs2\x" with Path
        ' "D:\Docs" is returned unchanged, because the character after the prefix is "2" and not a
        ' slash.
        If LCase(Strings.Left(strIn, Len(_docData.Path))) = LCase(_docData.Path) _
            AndAlso (Len(strIn) = Len(_docData.Path) OrElse Strings.Right(_docData.Path, 1) Like "[\/]" OrElse Mid(strIn, Len(_docData.Path) + 1, 1) Like "[\/]") Then
            result = Mid(strIn, Len(_docData.Path) + 1).TrimStart(New [Char]() {"\"c})
        Else
            result = strIn
        End If
        Return result
    End Function

    ''' <summary>
    ''' Sets the launch icon image and label text for the path type and whether it exists. The label
    ''' is shown only when an image was found, and then CheckLblExecuteWidth places it.
    ''' </summary>
    Private Sub TryToCreateExecuteLabel(fileProps As FileTypeProps)
        Dim img As Image = Nothing
        Dim lblExecText As [String] = Nothing

        Try
            If lblExecute IsNot Nothing Then
                ' Label text is reset and hidden first, so an empty path or an unmatched type
                ' leaves nothing visible.
                lblExecute.Text = Resources.Resources.DLG_0338
                lblExecute.Visible = False
            End If

            If picIcon IsNot Nothing Then
                picIcon.Visible = False
            End If

            If fileProps.FullName.IsNotEmpty() Then

                Select Case fileProps.Typ
                    Case FileTypeProps.Type.File
                        If System.IO.File.Exists(fileProps.FullName) Then
                            img = ImageHelper.GetFileImage(fileProps.FullName, ImageHelper.ImageSize.Size32)
                            lblExecText = Resources.Resources.DLG_0332a
                        Else
                            img = ImageHelper.GetFileImage("image.notfound", ImageHelper.ImageSize.Size32)
                            lblExecText = Resources.Resources.DLG_0419
                        End If
                    Case FileTypeProps.Type.Folder
                        If System.IO.Directory.Exists(fileProps.FullName) Then
                            img = ImageHelper.GetDirectoryImage(ImageHelper.ImageSize.Size32)
                            lblExecText = Resources.Resources.DLG_0418
                        Else
                            img = ImageHelper.GetFileImage("image.notfound", ImageHelper.ImageSize.Size32)
                            lblExecText = Resources.Resources.DLG_0420
                        End If
                    ' The hyperlink text is set in every case, but an image is added only when the
                    ' text passes Regexp.IsHyperLink. Otherwise the label stays hidden.
                    Case FileTypeProps.Type.Hyperlink
                        lblExecText = Resources.Resources.DLG_0333a
                        If Regexp.IsHyperLink(fileProps.FullName) Then
                            img = ImageHelper.GetHyperlinkImage(ImageHelper.ImageSize.Size32)
                        End If
                End Select

                If img IsNot Nothing Then
                    If picIcon IsNot Nothing Then
                        picIcon.Image = img
                    End If
                    If lblExecute IsNot Nothing Then
                        lblExecute.Text = lblExecText
                        CheckLblExecuteWidth()
                    End If
                End If
            End If
        Catch ex As Exception
            ' If anything fails, both the icon and the label are hidden before the error is shown.
            lblExecute.Visible = False
            picIcon.Visible = False
            Message.Show(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Shows an existing file as a scaled preview and grows the dialog to fit it. It returns False
    ''' for an empty path, a missing file, or a file over 8,000,000 bytes on its first check, and
    ''' True otherwise, even when the file cannot be read as an image.
    ''' </summary>
    Private Function TryToLoadPicture(fileProps As FileTypeProps) As Boolean
        Dim img As Image = Nothing
        Dim file As [String] = fileProps.FullName

        If file.IsNotEmpty() AndAlso System.IO.File.Exists(file) Then
            Dim fInfoPic As New System.IO.FileInfo(file)
            ' The size limit is checked once per browsed picture. After a file passes, later
            ' refreshes skip the check until Browse clears _isPictureInitialized.
            If Not _isPictureInitialized Then
                If fInfoPic.Length > 8000000 Then 'if file size bigger 8,0MB then resize image not allowed
                    _resizeImageAllowed = False
                    Return False
                End If
                _resizeImageAllowed = True
                _isPictureInitialized = True
            End If
            Try
                ' Files that are not images throw here. img then stays Nothing, and no preview is
                ' shown.
                img = ImageHelper.ImageRotateWithExifOrientation(Image.FromFile(file))
            Catch ex As Exception
                'do nothings
            End Try
            If img IsNot Nothing Then
                picBox.Visible = True
                picBox.Left = txtFile.Left()
                picBox.Image = img
                ' SetBoxSize sets _factor, and the height calculation below depends on it.
                SetBoxSize()
                ' At minimum height, the dialog grows by the preview width times the image's
                ' height-to-width ratio, capped at 550. For example, minimum 300, width 300 and
                ' factor 0.75 give 525, while factor 1 gives 600, which is capped to 550.
                If Size.Height = MinimumSize.Height Then
                    Dim newDlgHeight As Double = MinimumSize.Height + (BtnBrowse.Right - txtFile.Left()) * _factor
                    If newDlgHeight <= 550 Then
                        Height = CInt(newDlgHeight)
                    Else
                        Height = 550
                    End If
                Else
                    ' Otherwise the width is restored, and the preview panel takes the form width
                    ' with a height in the image's proportion.
                    Width = _size.Width
                    Me.PnlPreview.Width = Width
                    Me.PnlPreview.Height = CInt(Me.PnlPreview.Width*_factor)
                End If
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fits the picture to the preview panel's height while keeping its proportions, then shrinks
    ''' it if it would pass the Browse button. For example, an 800 × 600 image gives factor 0.75,
    ''' and a panel height of 300 gives width 400. If only 300 pixels are available, the result is
    ''' 300 × 225.
    ''' </summary>
    Private Sub SetBoxSize()
        If picBox.Image IsNot Nothing Then
            Dim maxBoxWidth As Integer = BtnBrowse.Right() - txtFile.Left
            _factor = CDbl(picBox.Image.Size.Height)/CDbl(picBox.Image.Size.Width)
            picBox.Height = PnlPreview.Height
            picBox.Width = CType(picBox.Height/_factor, Int32)
            If picBox.Right > BtnBrowse.Right Then
                picBox.Width = maxBoxWidth
                picBox.Height = CType(picBox.Width*_factor, Int32)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first registered control whose Tag equals the column name, or Nothing.
    ''' </summary>
    Private Function GetControl(ctlTag As [String]) As Control
        For Each ctl As Control In From ctl1 In EditableControls Where ctl1.Tag.ToString() = ctlTag
            Return ctl
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the path text and every registered editor's value into the row, then ends the edit.
    ''' Empty editors store DBNull for DateTime columns, "" for strings and 0 for other types. A
    ''' value that cannot be converted throws inside the Try, is ignored, and leaves that column as
    ''' it was.
    ''' </summary>
    Private Sub EditRow()
        Dim c As Control
        ' Column 1 is always written from the path box, whether or not it is registered.
        _docData.DTTableView(_docData.Index).Item(1) = txtFile.Text

        ' Every column is tried, but only columns with a control whose Tag matches get a value
        ' written.
        For z As Integer = 0 To _docData.DTTableView.Table.Columns.Count - 1
            c = GetControl(_docData.DTTableView.Table.Columns(z).ColumnName)
            If c IsNot Nothing Then
                If TypeOf c Is TextBox Then
                    Dim t As TextBox = DirectCast(c, TextBox)
                    Try
                        If t.Text.Trim() = "" Then
                            Select Case _docData.DTTableView.Table.Columns(z).DataType.FullName
                                Case GetType(DateTime).FullName
                                    _docData.DTTableView(_docData.Index).Item(z) = DBNull.Value
                                Case GetType(String).FullName
                                    _docData.DTTableView(_docData.Index).Item(z) = ""
                                Case Else
                                    _docData.DTTableView(_docData.Index).Item(z) = 0
                            End Select
                        Else
                            ' Non-empty text is assigned as a string and converted to the column
                            ' type by the row. For example, "12" goes into an Int32 column as 12,
                            ' while "abc" throws and is ignored.
                            _docData.DTTableView(_docData.Index).Item(z) = t.Text
                        End If
                    Catch ex As Exception
                        'do nothing
                    End Try
                ElseIf TypeOf c Is DateTimePicker Then
                    Dim d As DateTimePicker = DirectCast(c, DateTimePicker)
                    Try
                        ' Date.MinValue or an unticked box counts as an empty date.
                        If d.Value = Date.MinValue OrElse Not d.Checked Then
                            Select Case _docData.DTTableView.Table.Columns(z).DataType.FullName
                                Case GetType(DateTime).FullName
                                    _docData.DTTableView(_docData.Index).Item(z) = DBNull.Value
                                Case GetType(String).FullName
                                    _docData.DTTableView(_docData.Index).Item(z) = ""
                                Case Else
                                    _docData.DTTableView(_docData.Index).Item(z) = 0
                            End Select
                        Else
                            _docData.DTTableView(_docData.Index).Item(z) = d.Value
                        End If
                    Catch ex As Exception
                        'do nothing
                    End Try
                ElseIf TypeOf c Is MaskedTextBox Then
                    ' MaskedTextBox does not derive from TextBox, so it reaches this branch
                    ' instead of the first one.
                    Dim e As MaskedTextBox = DirectCast(c, MaskedTextBox)
                    Try
                        If e.Text.Trim() = "" Then
                            Select Case _docData.DTTableView.Table.Columns(z).DataType.FullName
                                Case "System.DateTime"
                                    _docData.DTTableView(_docData.Index).Item(z) = DBNull.Value
                                Case "System.String"
                                    _docData.DTTableView(_docData.Index).Item(z) = ""
                                Case Else
                                    _docData.DTTableView(_docData.Index).Item(z) = 0
                            End Select
                        Else
                            _docData.DTTableView(_docData.Index).Item(z) = e.Text
                        End If
                    Catch ex As Exception
                    End Try
                ElseIf TypeOf c Is CheckBox Then
                    Dim f As CheckBox = DirectCast(c, CheckBox)
                    Try
                        ' A checkbox always writes a Boolean, so a DBNull value becomes False once
                        ' OK is pressed.
                        _docData.DTTableView(_docData.Index).Item(z) = f.Checked
                    Catch ex As Exception
                        'do nothing
                    End Try
                Else
                    Try
                        ' Custom controls and any other registered type are saved through their
                        ' Text property.
                        _docData.DTTableView(_docData.Index).Item(z) = c.Text
                    Catch ex As Exception
                        'do nothing
                    End Try
                End If
            End If
        Next

        ' EndEdit commits the changes only if assigning values left the row in edit mode.
        If _docData.DTTableView(_docData.Index).IsEdit Then
            _docData.DTTableView(_docData.Index).EndEdit()
        End If
    End Sub

    ''' <summary>
    ''' Maps the checked radio button to _doc.Typ and the matching path caption. These are the same
    ''' three captions InitializeMainPanel measured.
    ''' </summary>
    Private Sub SetDocumentTyp()
        If RbtFile.Checked Then
            _doc.Typ = FileTypeProps.Type.File
            lblFile.Text = Resources.Resources.DLG_0279
        ElseIf RbtFolder.Checked Then
            _doc.Typ = FileTypeProps.Type.Folder
            lblFile.Text = Resources.Resources.DLG_0278
        ElseIf RbtLink.Checked Then
            _doc.Typ = FileTypeProps.Type.Hyperlink
            lblFile.Text = Resources.Resources.DLG_0336
        End If
    End Sub

    ''' <summary>
    ''' Collects the controls EditRow will save: any TextBox, CheckBox or DateTimePicker added to pnlMain, and
    ''' controls whose Name starts with "CustomControl". Name and Tag must already be set when the
    ''' control is added, because EditRow later matches on Tag.
    ''' </summary>
    Private Sub PnlMainControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles pnlMain.ControlAdded
        If TypeOf e.Control Is TextBox OrElse TypeOf e.Control Is CheckBox OrElse TypeOf e.Control Is DateTimePicker OrElse e.Control.Name.StartsWith("CustomControl") Then
            ' The list is created on the first matching control, so EditableControls stays Nothing
            ' if no control qualifies.
            If EditableControls Is Nothing Then
                _editableControls = New List(Of Control)()
            End If
            EditableControls.Add(e.Control)
        End If
    End Sub
End Class
End Namespace
