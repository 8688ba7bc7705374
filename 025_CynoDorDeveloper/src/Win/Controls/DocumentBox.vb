' Shows a record's documents in a grid inside a labeled box and passes the grid's events to the
' KarteiBL business layer. The constructor that takes control info builds and lays out the grid.
' InitializeData then loads the document rows and the column layout from BL and hands them to the
' grid, and ResetData detaches them again. The grid's callbacks ask KarteiBL for file names, the
' storage path and new entries, and they report selection changes, using index -1 once the last
' document is gone. Read-only switching captures the grid's own permissions once so that they can
' be restored later.
Imports System.ComponentModel
Imports CynoDor.Contracts.Developer
Imports CynoDor.Win.Dialogs
Imports CynoDor.Win.Controls
Imports CynoDor.Project.ManagementData.Config
Namespace Win.Controls
    Friend Class DocumentBox
        Inherits BaseBox
        Implements IDeveloperDataControl

        ''' <summary>
        ''' Table loaded by InitializeData; its TableName is also used to look up the base table
        ''' passed to the grid.
        ''' </summary>
        Private _dataTable As DataTable
        ''' <summary>
        ''' Held per DocumentBox instance. The first SetReadOnly call on an instance
        ''' captures its grid permissions, and that instance restores those values.
        ''' </summary>
        Private _allowDelete As Boolean?
        Private _allowEdit As Boolean?
        Private _allowNew As Boolean?

#Region "Constructor"
        ''' <summary>
        ''' This constructor only builds the designer components and names the grid's hidden column;
        ''' it neither calls InitGrid nor loads any data.
        ''' </summary>
        Sub New(ByVal gisKeyColName As String)
            MyBase.New(gisKeyColName)
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()
            DocumentGrid.HiddenColName = gisKeyColName
        End Sub


        Friend Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL, BoxTyp.DocumentBox)
            ' Dieser Aufruf ist für den Designer erforderlich.
            Try
                InitializeComponent()
                ' InitGrid must come after InitializeComponent because it configures DocumentGrid,
                ' which the designer code creates.
                InitGrid()
            Catch ex As Exception
                ' Any construction failure is rethrown wrapped together with CtlInfo, so the error
                ' identifies the failing control.
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
        End Sub

        Private Sub InitGrid()
            ' The grid's layout depends on whether this box fills its parent.
            Dim isFillDockStyle As Boolean = Dock = DockStyle.Fill
            DocumentGrid.InitDockStyle(isFillDockStyle)
            DocumentGrid.InitCtlLayout(Not AllowNew, Not AllowDelete, Not AllowEdit, True) 'eigentlich egal
            DocumentGrid.HiddenColName = KarteiBL.DataGis.KeyColName
        End Sub

#End Region

#Region "ControlEvents"
        ''' <summary>
        ''' The grid removes its active row itself; errors are shown to the user rather than
        ''' rethrown, so the UI event does not fail.
        ''' </summary>
        Private Sub DeleteEventHandler(ByVal index As Integer, ByVal currentRow As DataRow) Handles DocumentGrid.RowDeleteEvent
            Try
                DocumentGrid.DeleteActiveRow()
            Catch ex As Exception
                Info.Message.Show(ex)
            End Try
        End Sub

        Private Sub GridRowCountChanged(ByVal count As Integer) Handles DocumentGrid.RowCountChanged
            Try
                ' The header shows the box name with the new row count, so a count of 3 is passed
                ' as "3".
                SetBoxHeaderWithNameAndCount(CStr(count))
            Catch ex As Exception
                Info.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The grid's row index picks the file; selName is not used here.
        ''' </summary>
        Private Sub GridGetDocumentFile(ByVal index As Integer, ByVal selName As String, ByRef filename As String) Handles DocumentGrid.GetDocumentFile
            filename = KarteiBL.GetDocumentBoxFile(CtlInfo, index)
        End Sub

        Private Sub GridGetDocumentPath(ByVal index As Integer, ByVal selName As String, ByRef pathName As String) Handles DocumentGrid.GetDocumentPath
            pathName = KarteiBL.GetDocumentBoxFilePath(CtlInfo)
        End Sub

        ''' <summary>
        ''' KarteiBL registers the new value first, and then the dialog gets that control's file
        ''' path; editing is allowed only while KarteiBL is not read-only.
        ''' </summary>
        Private Sub GridAddNewDocument(ByRef docData As DocumentDLG.DocumentData, ByVal selectionTableName As String) Handles DocumentGrid.AddNewDocument
            KarteiBL.AddDocumentBoxValue(CtlInfo)
            docData = New DocumentDLG.DocumentData With {
                .Path = KarteiBL.GetDocumentBoxFilePath(CtlInfo),
                .AllowEdits = Not KarteiBL.IsReadOnly,
                .Caption = Lbl1.Text
            }
        End Sub

        Private Sub GridEditDocument(ByRef docData As DocumentDLG.DocumentData, ByVal selectionTableName As String) Handles DocumentGrid.EditDocument
            ' Same data as for a new document, plus the grid's current AllowDelete, which
            ' SetIsReadOnly may have cleared.
            docData = New DocumentDLG.DocumentData With {.Path = KarteiBL.GetDocumentBoxFilePath(CtlInfo), .AllowEdits = Not KarteiBL.IsReadOnly, .Caption = Lbl1.Text, .AllowDelete = DocumentGrid.AllowDelete}
        End Sub


        Private Sub IndexSelectedHandler(ByVal index As Integer, ByVal ctlIsActive As Boolean, ByVal currentRow As DataRow) Handles DocumentGrid.RowSelectedEvent
            Try
                KarteiBL.DocumentBoxIndexChanged(CtlInfo, index, ctlIsActive)
            Catch ex As Exception
                Info.Message.Show(ex)
            End Try
        End Sub

        Private Sub GridLastDocumentDeleted() Handles DocumentGrid.LastDocumentDeleted
            Try
                ' -1 tells KarteiBL that no document is selected any more, and the control is
                ' reported as active.
                KarteiBL.DocumentBoxIndexChanged(CtlInfo, -1, True)
            Catch ex As Exception
                Info.Message.Show(ex)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' The first call stores the grid's current permissions; True clears all three, and False
        ''' restores the stored ones. Example: AllowNew is True, SetReadOnly(True) stores True and
        ''' sets False, and SetReadOnly(False) sets True again. If the first call passes False, the
        ''' current values are stored and set back unchanged.
        ''' </summary>
        Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
            If _allowDelete Is Nothing Then _allowDelete = DocumentGrid.AllowDelete
            If _allowEdit Is Nothing Then _allowEdit = DocumentGrid.AllowEdit
            If _allowNew Is Nothing Then _allowNew = DocumentGrid.AllowNew

            If value Then
                DocumentGrid.AllowDelete = Not value
                DocumentGrid.AllowEdit = Not value
                DocumentGrid.AllowNew = Not value
            Else
                DocumentGrid.AllowDelete = _allowDelete.Value
                DocumentGrid.AllowEdit = _allowEdit.Value
                DocumentGrid.AllowNew = _allowNew.Value
            End If
        End Sub

        Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData

            Try
                Dim minimalAttributes As List(Of GcfDialogInfo.Column) = Nothing

                ' minimalAttributes starts as Nothing and is checked after this call, so the
                ' column layout is applied only when it comes back set.
                _dataTable = BL.GetDocumentBoxValues(CtlInfo, minimalAttributes)
                Dim selectedAttributes As List(Of BaseGrid.Column) = Nothing
                If minimalAttributes.IsNotNull Then
                    ' Each configured column becomes a grid column with the same Name, Alias and
                    ' Format; without them selectedAttributes stays Nothing and ColumnsList is
                    ' left as it was.
                    selectedAttributes = (From col As GcfDialogInfo.Column In minimalAttributes Select New BaseGrid.Column With {
                        .Name = col.Name,
                        .Alias = col.Alias,
                        .Format = col.Format}).ToList()
                    DocumentGrid.ColumnsList = selectedAttributes
                End If

                ' The loaded table is named after a selection, and KarteiBL maps that name to the
                ' base table the grid works on.
                Dim basetable As String = KarteiBL.GetBaseTableNameFromSelectionName(_dataTable.TableName)
                DocumentGrid.InitializeData(_dataTable, basetable, selectedAttributes, KarteiBL.DataGis)

            Catch ex As Exception
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
        End Sub

        Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
            Try
                ' Only the grid's binding is cleared; _dataTable keeps the loaded rows.
                DocumentGrid.Grid.DataSource = Nothing
            Catch ex As Exception
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
        End Sub

    End Class
End Namespace
