' Serves the dialog box, document box, picture box, dialog button and link box controls of a card
' by turning a control's configuration into DataGis selections, DataTables and events for the UI.
' A chosen dialog box row flows through DialogBoxHandler, which copies that row into the shared
' TmpSubdlgSelection temp table; GetSubDialog then builds a child KarteiBL on top of that table,
' and the result is shown either as a separate sub dialog or inside an inner dialog. Loaded tables
' are cached in KarteiDataSet under the control's selection name, and later calls reuse them
' unless a reload is asked for. Shared state includes TmpSubdlgSelection, KarteiDataSet,
' AppLockSave and _dialogButtonControlInfo. An open inner dialog must be saved and cleaned up
' before TmpSubdlgSelection is rebuilt, and DialogButtonHandler must run before
' HandleRefreshSubSelection can do anything.
Imports System.IO
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Extensions
Imports CynoDor.Resources
Imports CynoDor.Shared.Tools

Namespace Developer
Partial Public Class KarteiBL
    Implements IKarteiBl

#Region " DialogBox "

    ''' <summary>
    ''' Opens the sub dialog for the chosen row. When an inner dialog is bound to this box, that
    ''' dialog is refreshed in place; otherwise ShowSubDialog is raised. Afterwards the main record
    ''' is fetched again only if the child committed data and the current selection is still open.
    ''' </summary>
    Public Sub EditDialogBoxValue(ByVal controlInfo As GcfControlInfo,
                                  ByVal index As Integer,
                                  ByVal currentRow As DataRow) Implements IKarteiBl.EditDialogBoxValue

        ' GetInnerDialogCtrlId returns 0 when no InnerDialog control refers to this dialog box, so
        ' a positive id means the box drives an inner dialog.
        Dim subDialogId As Integer = CInt(GetInnerDialogCtrlId(controlInfo.Id))

        ' The old inner dialog is saved and cleaned up first, so its pending edits are written
        ' before DialogBoxHandler replaces TmpSubdlgSelection with the newly chosen row.
        If subDialogId > 0 Then  ' if TRUE: close actual inner Dialog
            RaiseEvent SaveInnerDialog(subDialogId)
            RaiseEvent CleanUpInnerDialog(subDialogId)
        End If

        ' DialogBoxHandler returns Nothing for a negative index, a closed selection, a missing
        ' primary key or key value, or a child whose Init failed; in each of these cases nothing
        ' is shown.
        Dim subKarteiBl = DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.GetSubKarteiBL, currentRow)
        If subKarteiBl.IsNull Then
            Exit Sub
        End If

        If subDialogId > 0 Then  ' if TRUE: viewing inner Dialog on form is required
            RaiseEvent RefreshInnerDialog(subDialogId, subKarteiBl)
        Else                     ' original action
            RaiseEvent ShowSubDialog(controlInfo.Id, subKarteiBl)

            ' Fetching the record at DataPosition again makes the main form show what the sub
            ' dialog committed. The lock state is copied first so the fetch sees it.
            If subKarteiBl.DataGisCommitted AndAlso DataGis.Table(Me.GetSelectionNameCurrent).Open Then
                AppLockSave = subKarteiBl.AppLockSave  ' it is too late to set AppLockSave in KarteiBl_OnValueChanged!!!
                FetchRecord(DataPosition)
            Else
                ' When nothing was committed, a save lock still held by the child is released here
                ' instead.
                If subKarteiBl.AppLockSave Then
                    SetApplicationLock(False, AppLockSender.InitBL)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the chosen dialog box row through a child KarteiBL. If the child reports that no
    ''' delete happened, the control selection and the record stay untouched.
    ''' </summary>
    Public Sub DeleteDialogBoxValue(ByVal controlInfo As GcfControlInfo, ByVal index As Integer,
                                    ByVal currentRow As DataRow) Implements IKarteiBl.DeleteDialogBoxValue

        Dim tmpNoMoreDelete As Boolean = False

        ' Closing the temp selection makes DialogBoxHandler read the row from the control's own
        ' selection instead of a stale TmpSubdlgSelection.
        DataGis.Table(Me.TmpSubdlgSelection).Close()

        Dim subKarteiBl As KarteiBL = DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.GetSubKarteiBL, currentRow)
        ' With no row or no sub dialog there is nothing to delete.
        If subKarteiBl.IsNull Then
            Exit Sub
        End If
        ' DeleteClicked sets tmpNoMoreDelete by reference; when it comes back True, the cleanup
        ' and refresh below are skipped.
        subKarteiBl.DeleteClicked(tmpNoMoreDelete)

        If Not tmpNoMoreDelete Then
            subKarteiBl.CleanUp()
            ' The control's selection is rebuilt so the deleted row disappears from the box before
            ' the main record is fetched again.
            Me.CreateSingleControlSelection(controlInfo)
            AppLockSave = subKarteiBl.AppLockSave  ' it is too late to set AppLockSave on KarteiBl_OnValueChanged!!!
            FetchRecord(DataPosition)

        End If
    End Sub

    ''' <summary>
    ''' Handles a row change in a dialog box: it shows the row's picture without building a map
    ''' selection, and rebuilds the inner dialog, if any, for the new row.
    ''' </summary>
    Public Sub DialogBoxIndexChanged(ByVal controlInfo As GcfControlInfo, ByVal index As Integer,
                                     ByVal ctlIsActive As Boolean, ByVal currentRow As DataRow) Implements IKarteiBl.DialogBoxIndexChanged

        Dim subDialogId As Integer = GetInnerDialogCtrlId(controlInfo.Id)

        If subDialogId > 0 Then  ' if TRUE: close actual inner Dialog

            RaiseEvent SaveInnerDialog(subDialogId)
            RaiseEvent CleanUpInnerDialog(subDialogId)
        End If

        ' IndexChangedNoSelection never creates a child KarteiBL; it only raises ShowPicture when
        ' a picture box is configured.
        DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.IndexChangedNoSelection, currentRow)

        If subDialogId > 0 Then  ' if TRUE: viewing inner Dialog on form
            ' A child is built only for an inner dialog; for a plain dialog box the sub dialog is
            ' opened later through EditDialogBoxValue.
            Dim subKarteiBl As KarteiBL = DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.GetSubKarteiBL, currentRow)
            RaiseEvent RefreshInnerDialog(subDialogId, subKarteiBl)
        End If

    End Sub

    ''' <summary>
    ''' Turns the chosen row into a map selection and shows its picture; no child KarteiBL is
    ''' created.
    ''' </summary>
    Public Sub SelectInMap(ByVal controlInfo As GcfControlInfo, ByVal index As Integer,
                           ByVal currentRow As DataRow) Implements IKarteiBl.SelectInMap

        DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.IndexChangedWithSelection, currentRow)
    End Sub

    ''' <summary>
    ''' Handles three modes. GetSubKarteiBL copies the row's key into TmpSubdlgSelection and returns
    ''' a child KarteiBL. IndexChangedWithSelection builds a one-value map selection and shows a
    ''' picture. IndexChangedNoSelection only shows a picture. Only GetSubKarteiBL can return
    ''' something other than Nothing.
    ''' </summary>
    Private Function DialogBoxHandler(ByVal controlInfo As GcfControlInfo, ByVal index As Integer,
                                      ByVal handlerType As DialogBoxHandlerType,
                                      ByVal currentRow As DataRow) As KarteiBL

        Dim selName As String
        Dim value As String = Nothing
        Dim primKey As String = Nothing

        ' --Initialize Defaults--
        Dim subKarteiBl As KarteiBL = Nothing

        ' A negative index means no row is selected, so there is nothing to look up.
        If index < 0 Then
            Return Nothing
        End If

        ' An open TmpSubdlgSelection is reused as the source; it still holds the row that an
        ' earlier call chose.
        Dim tmpSelectionExist = DataGis.Table(TmpSubdlgSelection).Open

        If Not tmpSelectionExist Then

            selName = Me.GetSelectionNameControl(controlInfo)
            Dim t = DataGis.Table(selName)
            If Not t.Open Then
                ' subKarteiBl is still Nothing here, so this returns Nothing for a closed control
                ' selection.
                Return subKarteiBl
            End If

            primKey = t.PrimaryKeyColumn
        Else
            selName = TmpSubdlgSelection
            Dim t = DataGis.Table(TmpSubdlgSelection)
            primKey = t.PrimaryKeyColumn    ' should be the same
        End If


        ' Without a primary key column, the chosen row cannot be identified in the next steps.
        If primKey.IsEmpty Then
            Return subKarteiBl
        End If

        ' Only these two modes need the key value; IndexChangedNoSelection skips reading it.
        If {DialogBoxHandlerType.GetSubKarteiBL,
            DialogBoxHandlerType.IndexChangedWithSelection}.Contains(handlerType) Then

            ' The passed DataRow is preferred; without it, the key is read from the selection at
            ' position index, for example the value of primKey at index 2.
            value = If(currentRow.IsNotNull, CynoDor.Data.DataTools.GetRecValueS(currentRow, primKey),
                       CStr(DataGis.Table(selName).GetRawValue(primKey, index)))
        End If

        ' Both index-changed modes end in this block and return Nothing.
        If handlerType <> DialogBoxHandlerType.GetSubKarteiBL Then
            ' value instead of index needed: lookup of value -> condition -> line num does not fit 
            If handlerType = DialogBoxHandlerType.IndexChangedWithSelection Then
                Dim pNchTab = GetNachTabByCondition(selName, selName, 0, controlInfo)
                ' The map selection holds only the rows whose primKey equals the single value read
                ' above.
                DataGis.CreateSelectionMiFromTable(pNchTab, primKey, New ArrayList({value}))
            End If
            ' Val gives 0 for empty or non-numeric text, so a control without a picture box id
            ' never raises ShowPicture.
            Dim pictureId As Integer = Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.PictureBoxID))
            If pictureId > 0 Then
                Dim filePath = GetPictureBoxFilePath(controlInfo, selName, index)
                ' Only Nothing suppresses the event; an empty string from GetPictureBoxFilePath is
                ' still passed on.
                If filePath IsNot Nothing Then
                    RaiseEvent ShowPicture(pictureId, filePath)
                End If
            End If
            Return Nothing
        End If


        If value Is Nothing Then
            Return subKarteiBl
        End If

        ' TmpSubdlgSelection is rebuilt to contain only the rows of selName whose primKey equals
        ' value; GetSubDialog then opens the child on that table.
        DataGis.CreateTempTable(selName, TmpSubdlgSelection, primKey, value, True)
        subKarteiBl = Me.GetSubDialog(TmpSubdlgSelection, controlInfo)

        ' Closing the temp table on failure keeps the next call from taking the tmpSelectionExist
        ' branch with this row.
        If subKarteiBl.IsNull Then
            DataGis.Table(TmpSubdlgSelection).Close()
        End If

        Return subKarteiBl

    End Function

    ''' <summary>
    ''' Adds a table to KarteiDataSet only when no table of that name is cached yet, and re-applies
    ''' its view permissions. In read-only mode the three locals keep their default False, so new,
    ''' edit and delete are all switched off.
    ''' </summary>
    Private Sub AddDataTable(ByVal dt As DataTable)
        Dim newValue As Boolean
        Dim editValue As Boolean
        Dim deleteValue As Boolean

        If Not Me.IsReadOnly Then
            newValue = dt.DefaultView.AllowNew
            editValue = dt.DefaultView.AllowEdit
            deleteValue = dt.DefaultView.AllowDelete
        End If

        If KarteiDataSet.Tables(dt.TableName) Is Nothing Then
            KarteiDataSet.Tables.Add(dt)
            '   remember actual state of AllowNew, AllowEdit, AllowDelete
            '   because user can change state and restore it later
            dt.DefaultView.AllowNew = newValue
            dt.DefaultView.AllowEdit = editValue
            dt.DefaultView.AllowDelete = deleteValue
        End If

    End Sub

    ''' <summary>
    ''' Removing a table name that is not cached does nothing.
    ''' </summary>
    Private Sub RemoveDataTable(ByVal tblName As String)
        If KarteiDataSet.Tables(tblName) IsNot Nothing Then
            KarteiDataSet.Tables.Remove(tblName)
        End If

    End Sub

    ''' <summary>
    ''' Finds the target table of the control from the last link, or asks the UI through
    ''' SpecialSelectGetNachTab when there are no links. It then loads the dialog info for that
    ''' table and returns the control's selection table with view permissions taken from that info.
    ''' When no dialog info exists, it returns Nothing and columns is left unchanged.
    ''' </summary>
    Public Function GetDialogBoxValues(ByVal controlInfo As GcfControlInfo, ByRef columns As List(Of GcfDialogInfo.Column),
                                       ByVal reload As Boolean) As DataTable Implements IKarteiBl.GetDialogBoxValues

        Dim index As Integer
        Dim returnValue As DataTable = Nothing
        Dim nachtab As String = Nothing
        Dim dialogInfo As GcfDialogInfo
        Dim nachTabInfo As ILink.LinkInfo()

        nachTabInfo = GetDialogBoxLinkInfo(controlInfo)
        If nachTabInfo Is Nothing Then
            RaiseEvent SpecialSelectGetNachTab(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle),
                                               nachtab)
        Else
            ' The last link in the chain names the target table; with three links, index is 2.
            index = nachTabInfo.Length - 1
            nachtab = nachTabInfo(index).NachTab
        End If

        dialogInfo = Gcf.GetDialogInfo(nachtab, controlInfo.Filter)

        If dialogInfo IsNot Nothing Then
            Dim addToDataSet As Boolean = False

            columns = dialogInfo.ColList

            Dim controlSelectionName As String = Me.GetSelectionNameControl(controlInfo)

            ' A reload drops the cached table and reads a fresh one that is cached again below.
            ' Without a reload, the cached table is reused, and a freshly read table is not
            ' cached.
            If reload Then
                RemoveDataTable(controlSelectionName)

                returnValue = DataGis.Table(controlSelectionName).GetDataTable()
                addToDataSet = True
            Else
                returnValue = KarteiDataSet.Tables(controlSelectionName)
                If returnValue Is Nothing Then
                    returnValue = DataGis.Table(controlSelectionName).GetDataTable()
                End If
            End If

            ' NewRow Permission should be hidden in a One data record table: New row in table schould be
            ' possible on all other tables.
            ' when the new row permission is hidden, the user does not know where the new saved row went.
            ' he looses the selection
            ' another way to solve this problem would be to switch the view to the last row in table.
            If nachTabInfo IsNot Nothing Then
                ' index is set only when link info exists, and that is exactly the case this
                ' branch is guarded by.
                If nachTabInfo(index).Verbindung Then
                    returnValue.DefaultView.AllowNew = False
                End If
            End If

            returnValue.DefaultView.AllowDelete = dialogInfo.Deletable

            ' NurLesen overrides the Deletable setting above and switches all three permissions
            ' off.
            If dialogInfo.NurLesen Then
                returnValue.DefaultView.AllowNew = False
                returnValue.DefaultView.AllowEdit = False
                returnValue.DefaultView.AllowDelete = False
            End If

            ' AddDataTable reads these permissions back and re-applies them, so they survive the
            ' add unless the card is read-only.
            If addToDataSet Then
                AddDataTable(returnValue)
            End If
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Appends a row to the cached document table whose link key is copied from the first row of
    ''' the main table. Only the first link's keys are used, and the table must already be in
    ''' KarteiDataSet.
    ''' </summary>
    Public Sub AddDocumentBoxValue(ByVal controlInfo As GcfControlInfo) Implements IKarteiBl.AddDocumentBoxValue

        Dim dt As DataTable = GetMainDataTable()

        Dim selectionName As String = Me.GetSelectionNameControl(controlInfo)
        Dim dvDocuInfo As DataTable = KarteiDataSet.Tables(selectionName)
        Dim linkID As Integer = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkID)
        Dim linkInfos As ILink.LinkInfo() = Gcf.LinkBL.GetLinkInfos(linkID, DlgInfo.Tabelle)
        Dim vonTabKey As String = linkInfos(0).VonTabKey
        Dim nachTabKey As String = linkInfos(0).NachTabKey
        Dim newDocuInfo As DataRow = dvDocuInfo.NewRow()

        ' For example, if the first link maps the main table's key to the document table's key and
        ' the main row has key 17, the new row gets 17 in that column.
        newDocuInfo.Item(nachTabKey) = dt.Rows(0)(vonTabKey)   'assign Key of MainDataTable
        dvDocuInfo.Rows.Add(newDocuInfo)

    End Sub

    ''' <summary>
    ''' Returns the cached document table when there is one, otherwise a freshly read one that is
    ''' not cached. In read-only mode its view is locked either way.
    ''' </summary>
    Public Function GetDocumentBoxValues(ByVal controlInfo As GcfControlInfo, ByRef colList As List(Of GcfDialogInfo.Column)) As DataTable Implements IKarteiBl.GetDocumentBoxValues

        Dim tabelle As String

        colList = controlInfo.GetColumns

        ' try to get values from KarteiDataSet
        tabelle = Me.GetSelectionNameControl(controlInfo)
        Dim ds As DataTable = KarteiDataSet.Tables(tabelle)
        If ds Is Nothing Then
            ds = Me.GetSelectionValues(controlInfo)
        End If

        If Me.IsReadOnly Then
            ds.DefaultView.AllowNew = False
            ds.DefaultView.AllowEdit = False
            ds.DefaultView.AllowDelete = False
        End If

        Return ds

    End Function

    ''' <summary>
    ''' Reads the control's selection from DataGis without touching KarteiDataSet.
    ''' </summary>
    Private Function GetSelectionValues(ByVal controlInfo As GcfControlInfo) As DataTable

        Dim tabelle As String

        tabelle = Me.GetSelectionNameControl(controlInfo)
        Dim ds As DataTable = DataGis.Table(tabelle).GetDataTable()

        Return ds
    End Function

    ''' <summary>
    ''' Builds the document folder from the folder of the link target table's file, falling back to
    ''' the application path. A relative Dokumentenpfad is appended to that folder, while a drive or
    ''' UNC path is used as it stands; for example, a table under E:\Data with "Scans" gives
    ''' E:\Data\Scans.
    ''' </summary>
    Public Function GetDocumentBoxFilePath(ByVal controlInfo As IGcfControlInfo) As String Implements IKarteiBl.GetDocumentBoxFilePath
        Dim linkID As Integer = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkID)
        Dim linkInfos As ILink.LinkInfo() = Gcf.LinkBL.GetLinkInfos(linkID, DlgInfo.Tabelle)
        Dim nachTab As String = linkInfos(0).NachTab
        Dim docuTabPath = DataGis.Table(nachTab).FilePath
        Dim rootPath As String = IO.Path.GetDirectoryName(docuTabPath)        'docuTabPath in case docuPath is empty

        If String.IsNullOrEmpty(rootPath) Then
            rootPath = ApplicationInfoDev.GetInfo.AppPath
        End If

        Dim docuPath As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Dokumentenpfad)

        If Not String.IsNullOrEmpty(docuPath) Then

            ' IndexOf(":\") = 1 accepts a drive-letter form such as "E:\", and a leading "\\"
            ' marks a UNC path; any other text counts as relative.
            If Not docuPath.StartsWithIC("\\") AndAlso docuPath.IndexOf(":\") <> 1 Then
                docuPath = Path.Combine(rootPath, docuPath)
            End If
        Else
            docuPath = rootPath
        End If

        Return docuPath

    End Function

    '-------------------------------------------------------------------------------
    Public Function GetDocumentBoxFile(ByVal controlInfo As GcfControlInfo,
                            ByVal index As Integer) As String Implements IKarteiBl.GetDocumentBoxFile

        ' The second column of the selection is taken as the file name column. index refers to the
        ' DefaultView, so a sorted or filtered view changes which row it points to.
        Dim selectionName As String = Me.GetSelectionNameControl(controlInfo)
        Dim docView As DataView = KarteiDataSet.Tables(selectionName).DefaultView
        Dim colFileNameDocu As String = DataGis.Table(selectionName).Column(1).Name
        Dim rowView As DataRowView = docView(index)

        Return FileName(controlInfo, colFileNameDocu, rowView)

    End Function

    '-------------------------------------------------------------------------------
    'Gets the filename concatenation of possible path and filename, hides "C:\Dateiname.txt" => "Dateiname.txt"
    '-------------------------------------------------------------------------------
    Public Function FileName(ByVal controlInfo As GcfControlInfo,
                             ByVal docCol As String,
                             ByVal row As DataRowView) As String

        ' Returns Nothing for a missing row or a null file cell; otherwise the name is resolved
        ' against this control's document folder.
        If row Is Nothing OrElse IsDBNull(row(docCol)) Then
            Return Nothing
        Else
            Dim docName As String = CStr(row(docCol))
            Dim filepath As String = GetDocumentBoxFilePath(controlInfo)
            Return GetFileName(docName, filepath)
        End If
    End Function

    ''' <summary>
    ''' Same as the other overload, but the folder comes from MultiEditorBoxBL by document table
    ''' name instead of from control options.
    ''' </summary>
    Public Function FileName(ByVal docCol As String,
                             ByVal docuTable As String,
                             ByVal row As DataRowView) As String

        If row Is Nothing OrElse IsDBNull(row(docCol)) Then
            Return Nothing
        Else
            Dim docName As String = CStr(row(docCol))
            Dim filepath As String = MultiEditorBoxBL.GetDocumentBoxFilePath(docuTable)
            Return GetFileName(docName, filepath)
        End If
    End Function

    ''' <summary>
    ''' Hyperlinks come back unchanged. A name without a UNC prefix or ":\" is joined to rootPath,
    ''' so "report.pdf" with "E:\Docs" gives "E:\Docs\report.pdf". An absolute path that exists is
    ''' normalised through FileInfo, and one that does not exist is returned as given.
    ''' </summary>
    Private Function GetFileName(ByVal fName As String, ByVal rootPath As String) As String

        Dim docName As String = fName
        If Not Regexp.IsHyperLink(docName) Then
            If Not docName.StartsWithIC("\\") AndAlso Not InStr(docName, ":\") > 0 Then
                Return Path.Combine(rootPath, docName)
            ElseIf File.Exists(docName) OrElse IO.Directory.Exists(docName) Then
                Dim fileI As New FileInfo(docName)
                Return fileI.FullName
            Else
                Return docName
            End If
        Else
            Return docName
        End If
    End Function

    ''' <summary>
    ''' A negative index sends an empty path with ShowPicture, and a Nothing result from the path
    ''' lookup sends nothing.
    ''' </summary>
    Public Sub DocumentBoxIndexChanged(ByVal controlInfo As GcfControlInfo,
                                       ByVal index As Integer,
                                       ByVal ctlIsActive As Boolean) Implements IKarteiBl.DocumentBoxIndexChanged

        Dim pictureId As Integer = CInt(Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.PictureBoxID)))
        If pictureId > 0 Then
            Dim filePath As String
            If index < 0 Then
                filePath = ""
            Else
                Dim selName = Me.GetSelectionNameControl(controlInfo)
                filePath = GetPictureBoxFilePath(controlInfo, selName, index)
            End If
            If filePath IsNot Nothing Then
                RaiseEvent ShowPicture(pictureId, filePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the InnerDialog control of this dialog whose DialogboxID item names the given box, or
    ''' returns 0.
    ''' </summary>
    Private Function GetInnerDialogCtrlId(ByVal dialogBoxId As Long) As Long
        Dim subDialogBoxControls As GcfControlInfo() = CType(Gcf.GetControlInfos($"DialogID = {Me.DlgInfo.Id} AND " +
                                          $"TYP = '{"InnerDialog"}' AND " +
                                          $"Funktion LIKE '*{IGcfControlInfo.ItemNameEnum.DialogboxID}={dialogBoxId}*'"), GcfControlInfo())
        If subDialogBoxControls.IsNull Then
            Return 0
        End If

        ' The LIKE filter also matches longer numbers: searching for 1 matches "DialogboxID=12"
        ' too. The loop therefore compares the parsed number exactly, and items that cannot be
        ' parsed count as 0.
        For Each subDlgCtlInfo In subDialogBoxControls
            Dim subDlgBoxId As Integer = subDlgCtlInfo.GetFunktionItemValue(
                                        IGcfControlInfo.ItemNameEnum.DialogboxID).ConvertTo(Of Integer)(0)
            If subDlgBoxId = dialogBoxId Then
                Return subDlgCtlInfo.Id
            End If
        Next

        Return 0
    End Function

#End Region


#Region " Picture "
    ''' <summary>
    ''' Valid only for PictureBox controls; the picture is taken from row 0 of the current
    ''' selection.
    ''' </summary>
    Public Function GetPictureBoxFilePath(ByVal ctlInfo As GcfControlInfo) As String _
            Implements IKarteiBl.GetPictureBoxFilePath
        If ctlInfo.Typ <> "PictureBox" Then
            Dim errMsg = ERR_0034
            Throw New NotSupportedException(ctlInfo.DebugInfo & errMsg)
        End If
        Return GetPictureBoxFilePath(ctlInfo, GetSelectionNameCurrent(), 0)
    End Function

    ''' <summary>
    ''' Reads the picture file name of a row. The column is DbSpalte when tableName is the current
    ''' selection, otherwise the PictureBoxColumn item; with neither set, it returns Nothing.
    ''' </summary>
    Public Function GetPictureBoxFilePathFromTable(ctlInfo As GcfControlInfo,
                                   tableName As String,
                                   index As Integer) As String _
                                   Implements IKarteiBl.GetPictureBoxFilePathFromTable
        Dim picFile As String
        Dim fileCol = ""

        'Option KARTEI:       Bildinfo-tabelle ist Karteitabelle
        '       AUTOKARTEI:   Bildinfo-Tabelle ist Defaulttabelle = Karteitabelle
        'Option SUBDIALOG:    Bildinfo-Tabelle ist Subdialogselektion und Kartei_Tabelle.
        'Case AUTOKARTEI und SUBDIALOG fehlt bisher
        If Me.GetSelectionNameCurrent = tableName Then
            fileCol = ctlInfo.DbSpalte
        End If

        If fileCol = "" Then
            fileCol = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.PictureBoxColumn)
        End If

        If fileCol = "" Then
            Return Nothing
        End If

        ' The view over the cached table is sorted by DataGis.RowId and shows only current rows,
        ' so index is counted over undeleted rows in row-id order.
        Dim dv As DataView = If(KarteiDataSet.Tables(tableName) Is Nothing, Nothing, New DataView(KarteiDataSet.Tables(tableName), "", DataGis.RowId, DataViewRowState.CurrentRows))

        ' An index past the cached rows, or a table that is not cached, falls back to the raw
        ' value in the DataGis table.
        If dv IsNot Nothing AndAlso index <= dv.Count - 1 Then
            picFile = CynoDor.Data.DataTools.GetTrimmedRecValueS(dv(index), fileCol)
        Else
            picFile = CStr(DataGis.Table(tableName).GetRawValue(fileCol, index))
        End If

        Return picFile.Trim
    End Function

    ''' <summary>
    ''' Resolves a picture file. A fixed PictureBoxPicture item wins over the row value, a drive or
    ''' UNC path is used directly, and a relative name is tried next to the Gcf file first, then in
    ''' the folder of the table's file plus Dokumentenpfad. The result is the path only when the
    ''' file exists, otherwise "", except that a missing table file gives Nothing.
    ''' </summary>
    Public Function GetPictureBoxFilePath(ctlInfo As GcfControlInfo,
                                   tableName As String,
                                   index As Integer) As String
        Dim picPath As String
        Dim picFile As String

        picFile = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.PictureBoxPicture)

        If String.IsNullOrEmpty(picFile) Then
            picFile = GetPictureBoxFilePathFromTable(ctlInfo, tableName, index)
        End If

        If Not String.IsNullOrEmpty(picFile) AndAlso
           (picFile.IndexOf(":\") = 1 OrElse picFile.IndexOf("\\") = 0) Then
            GetPictureBoxFilePath = picFile
        Else
            ' A relative picture name that exists next to the configuration file is returned at
            ' once, before any table folder is looked at.
            Dim rootPath = Path.GetDirectoryName(Gcf.Path)
            If IO.Directory.Exists(rootPath) AndAlso Not String.IsNullOrEmpty(picFile) Then
                Dim fullPath = Path.Combine(rootPath, picFile)
                If File.Exists(fullPath) Then
                    Return fullPath
                End If
            End If

            Dim filePath As String = Nothing
            If String.IsNullOrEmpty(filePath) Then
                ' For the current selection, the file of the dialog's own table supplies the
                ' folder.
                If GetSelectionNameCurrent() = tableName Then
                    filePath = DataGis.Table(DlgInfo.Tabelle).FilePath
                End If
                If String.IsNullOrEmpty(filePath) Then
                    ' A temporary selection is mapped to an underlying table name before FilePath
                    ' is read: through MiDataGIS for a mappable table, otherwise through the
                    ' selection name. With no base name found, it throws.
                    If DataGis.Table(tableName).Temporary Then
                        If DataGis.Table(tableName).Mappable AndAlso MiDataGIS.Table(tableName).Open Then
                            tableName = MiDataGIS.Table(tableName).ToMiTable.MappableTable
                            ' A second mapping step covers a mappable table that is itself
                            ' temporary; deeper chains are not followed.
                            If DataGis.Table(tableName).Temporary Then
                                tableName = MiDataGIS.Table(tableName).ToMiTable.MappableTable
                            End If
                        Else
                            tableName = GetBaseTableNameFromSelectionName(tableName)
                            If String.IsNullOrEmpty(tableName) Then
                                Throw New NotImplementedException(ctlInfo.DebugInfo & ERR_0035)
                            End If
                        End If
                    End If
                    filePath = DataGis.Table(tableName).FilePath
                End If
            End If
            ' Returning Nothing here differs from the "" returned at the end for a picture file
            ' that does not exist.
            If Not File.Exists(filePath) Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(picFile) Then picFile = ""
            picPath = Path.GetDirectoryName(filePath)
            Dim bilderPfad = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Dokumentenpfad)
            If Not String.IsNullOrEmpty(bilderPfad) Then
                ' For example, a table file in E:\Data with Dokumentenpfad "Bilder" and picture
                ' "a.jpg" gives E:\Data\Bilder\a.jpg; an absolute Dokumentenpfad replaces the
                ' table folder.
                If Not bilderPfad.StartsWithIC("\\") AndAlso bilderPfad.IndexOf(":\") <> 1 Then
                    GetPictureBoxFilePath = Path.Combine(picPath, bilderPfad, picFile)
                Else
                    GetPictureBoxFilePath = Path.Combine(bilderPfad, picFile)
                End If
            Else
                GetPictureBoxFilePath = Path.Combine(picPath, picFile)
            End If
        End If

        ' The function name serves as the result variable, and this final check applies to every
        ' branch above.
        If File.Exists(GetPictureBoxFilePath) Then
            Return GetPictureBoxFilePath
        Else
            Return ""
        End If

    End Function

#End Region

#Region " DialogButton "

    ''' <summary>
    ''' Builds a temp selection of the rows linked to the current record along the button's link
    ''' chain and returns a child KarteiBL over it. selname is passed back so the caller can later
    ''' hand it to CleanSelection. It throws when the control has no link info, and returns Nothing
    ''' when the selection is empty.
    ''' </summary>
    Public Function DialogButtonHandler(ByVal controlInfo As GcfControlInfo,
                                        ByRef selname As String) As KarteiBL Implements IKarteiBl.DialogButtonHandler
        Dim navtabInfo As ILink.LinkInfo()
        Dim subKarteiBL As KarteiBL

        navtabInfo = GetDialogBoxLinkInfo(controlInfo)

        If navtabInfo IsNot Nothing Then

            Dim auftragstabelle As String = Me.GetSelectionNameCurrent()

            selname = Me.GetSelectionNameControl(controlInfo)
            DataGis.CreateTempTable(auftragstabelle, selname, navtabInfo)

            ' Dialog nur anzeigen, wenn Selektion nicht leer
            If DataGis.Table(selname).Rows.Count > 0 Then
                ' The control is remembered only for a non-empty selection, so
                ' HandleRefreshSubSelection can rebuild this selection when the child raises
                ' RefreshSubSelection.
                _dialogButtonControlInfo = controlInfo
                subKarteiBL = GetSubDialog(selname, controlInfo)
            Else
                subKarteiBL = Nothing
            End If
        Else
            Throw New Exception(String.Format(ERR_0036, controlInfo.Typ, controlInfo.Id))
        End If
        Return subKarteiBL
    End Function

    ''' <summary>
    ''' Only temp tables registered in SelectionNameManager are closed and removed; any other name
    ''' is left alone.
    ''' </summary>
    Public Sub CleanSelection(selname As String) Implements IKarteiBl.CleanSelection
        If SelectionNameManager.ContainsTempTable(selname) Then
            DataGis.Table(selname).Close()
            SelectionNameManager.Remove(selname)
        End If
    End Sub
    ''' <summary>
    ''' Open a SubDialog for a Selection
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="controlInfo"></param>
    ''' <returns>SubKarteiBL</returns>
    ''' <remarks></remarks>
    Private Function GetSubDialog(ByVal tableName As String,
                                  ByVal controlInfo As GcfControlInfo) As KarteiBL

        Dim subKarteiBL As KarteiBL
        Dim vonTab As String = Nothing
        Dim nachTab As String = Nothing
        Dim subGcf = Gcf
        ' Without link info, both table names come from event handlers keyed by the control's
        ' special selection name, and an empty name throws.
        Dim linkInfos As ILink.LinkInfo() = GetDialogBoxLinkInfo(controlInfo)
        If linkInfos.IsNull Then
            Dim specialSelection As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle)
            If specialSelection.IsEmpty Then
                Throw New Exception(String.Format(ERR_0037, controlInfo.Typ.ToString(), controlInfo.Id))
            End If
            RaiseEvent SpecialSelectGetVonTab(specialSelection, vonTab)
            RaiseEvent SpecialSelectGetNachTab(specialSelection, nachTab)
        Else
            ' "first-p" for "NewRow" AND ALSO the "last-p" here (for Checking Access Permissions)
            Dim index As Integer = linkInfos.Length - 1
            nachTab = linkInfos(index).NachTab
        End If

        ' A per-row condition, read at row 0 of tableName, may redirect the child to another
        ' table.
        nachTab = GetNachTabByCondition(tableName, nachTab, 0, controlInfo)

        Dim subGCFFilePath As String
        Dim dialogOption As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkName2)
        Dim newLicense As Boolean = VollLizenz
        ' With the AUTOKARTEI option, the child gets its own configuration file looked up for its
        ' table, and the license is checked against it.
        If dialogOption IsNot Nothing AndAlso dialogOption.IsEqual("AUTOKARTEI", True) Then
            subGCFFilePath = GetGcfPath(nachTab)
            subGcf = New Gcf(subGCFFilePath)
            ApplicationInfoDev.GetInfoDev.CheckLicense(subGcf)
        End If

        ' When the caller passes TmpSubdlgSelection itself, it is used as it is. Any other source
        ' is first copied into TmpSubdlgSelection, or, for AUTOKARTEI, turned into a selection of
        ' nachTab.
        If tableName <> TmpSubdlgSelection Then
            If Not dialogOption.IsEqual("AUTOKARTEI", True) Then
                DataGis.CreateTempTableFromTable(tableName, TmpSubdlgSelection, nachTab)
            Else
                DataGis.CreateSelectionFromTable(tableName, nachTab)
            End If
        End If


        Dim newDialogLevel = DialogLevel + 1
        subKarteiBL = New KarteiBL(newLicense)
        ' The condition reduces to AppLockInit OrElse AppLockFetch OrElse AppLockSave, so any lock
        ' held here marks the child with AppLockBase.
        If Not (Not AppLockInit AndAlso Not AppLockFetch) OrElse AppLockSave Then
            subKarteiBL.AppLockBase = True
        End If

        ' The child's dialogs and messages are re-raised through this instance, so the UI that
        ' listens to the parent also serves the child.
        AddHandler subKarteiBL.YesOrNoDialog, AddressOf RaiseYesOrNoDialog
        AddHandler subKarteiBL.ShowMessage, AddressOf RaiseShowMessage
        AddHandler subKarteiBL.ShowPrimKeyDlg, AddressOf RaiseShowPrimKeyDlg
        AddHandler subKarteiBL.RefreshSubSelection, AddressOf HandleRefreshSubSelection

        ' The child registers its selections with the parent's manager, which lets the parent find
        ' them as well.
        subKarteiBL.ParentSelNameManager = SelectionNameManager

        ' An Init result above 0 counts as success; only then is the map handler attached and the
        ' child returned.
        If subKarteiBL.Init(subGcf, MainGis, newDialogLevel, nachTab) > 0 Then
            AddHandler subKarteiBL.RunMapBasicAutokartei, AddressOf ShowMapBasicAutokartei

            ' The child never docks and keeps the entry level of the dialog that opened the chain.
            subKarteiBL.DlgInfo.Docking = IGcfDialogInfo.DockingType.None
            subKarteiBL.EntryDialogLevel = EntryDialogLevel
            Return subKarteiBL
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Picks a target table from "value=table" pairs by reading the condition column at row index.
    ''' For example, with pairs "A=T1,B=T2" and a cell value of "B", it returns "T2". The first
    ''' matching pair wins, and with no match or any empty setting the given nachTab is returned
    ''' unchanged.
    ''' </summary>
    Private Function GetNachTabByCondition(ByVal tableName As String,
                                           ByVal nachTab As String,
                                           index As Integer, controlInfo As IGcfControlInfo) As String
        Dim condCol = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkName1)    'eg. MATERIAL
        If condCol.IsEmpty Then Return nachTab

        Dim tabCondition = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.TabConditions)    'eg. "ZAEHLER=GmZaehler,SCHAENDEL=Schaendl"
        If tabCondition.IsEmpty Then Return nachTab
        Dim condValue As String = CStr(DataGis.Table(tableName).GetRawValue(condCol, index))
        If condValue.IsEmpty Then Return nachTab

        Dim eqs = tabCondition.Split(","c)
        For Each eq In eqs
            Dim splitS = eq.Split("="c)        'condition values
            If splitS(0) = condValue Then
                nachTab = splitS(1)        'overwrite nachTab
                Exit For
            End If
        Next

        Return nachTab

    End Function

    ''' <summary>
    ''' Looks up the configuration file name for a table in GmGroupTable, quoting the name through
    ''' HandleQuotes, and places it under the application path.
    ''' </summary>
    Public Function GetGcfPath(ByVal tableName As String) As String

        Dim confName As String = MiDataGIS.Table("GmGroupTable").ExecuteScalar(
            $"Select {"ConfigFileName"} From {"GmGroupTable"} Where {"TableName"} = {MiDataGIS.HandleQuotes(tableName)}", True)

        Return Path.Combine(ApplicationInfoDev.GetInfo.AppPath, confName)

    End Function

    ''' <summary>
    ''' Does nothing until DialogButtonHandler has stored a control. It then rebuilds that button's
    ''' selection from the current record and copies it into TmpSubdlgSelection again, using the
    ''' same condition-based target table as GetSubDialog.
    ''' </summary>
    Private Sub HandleRefreshSubSelection()
        Dim linkInfos As ILink.LinkInfo()

        If _dialogButtonControlInfo Is Nothing Then Exit Sub

        linkInfos = GetDialogBoxLinkInfo(_dialogButtonControlInfo)

        If linkInfos IsNot Nothing Then
            Dim currSelectionName As String = Me.GetSelectionNameCurrent()
            Dim selName As String = Me.GetSelectionNameControl(_dialogButtonControlInfo)

            DataGis.CreateTempTable(currSelectionName, selName, linkInfos)
            DataGis.CreateTempTableFromTable(selName, TmpSubdlgSelection, GetNachTabByCondition(selName, linkInfos(linkInfos.Length - 1).NachTab, 0, _dialogButtonControlInfo))
        End If
    End Sub
#End Region

#Region " Zugriffliste "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gibt den Datentabelle der Zugriffliste und den Primärschlüssel
    ''' der Nachtabelle zurück.
    ''' </summary>
    ''' <param name="controlInfo">ControlInfo mit den Optionen</param>
    ''' <param name="keyColName">Primärschlüssel der Nachschlagtabelle</param>
    ''' <returns>Datatabelle</returns>
    ''' <remarks>
    ''' <para>
    ''' Die Datatabelle liefert neue Datensätze mit Default- und AutoincrementWerten.
    ''' </para>
    ''' <para>
    '''     <list type="bullet">
    '''         <item>Der Primärschlüssel sollte angegeben werden
    '''         </item>
    '''         <item>Es sollte eine <see langword="Kennung" /> (NachTab) für die Nachschlagtabelle bestehen
    '''         </item>
    '''     </list>
    ''' </para>
    ''' </remarks>
    Public Function GetLinkBoxDataTable(ByVal controlInfo As GcfControlInfo, _
                                        ByRef keyColName As String) As DataTable Implements IKarteiBl.GetLinkBoxDataTable
        Dim linkInfos() As ILink.LinkInfo
        Dim tableName As String
        Dim lbMaxKey As Object
        Dim returnValue As DataTable
        Dim toLinkIndex As Integer

        ' Only LinkBox controls are accepted, and a LinkID without link info is rejected too.
        If controlInfo.Typ <> "LinkBox" Then
            Throw New ArgumentException(String.Format(ERR_0038, "LinkBox"), "controlInfo")
        End If

        Dim linkID = CInt(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkID))
        linkInfos = Gcf.LinkBL.GetLinkInfos(linkID, DlgInfo.Tabelle)
        If IsNothing(linkInfos) Then
            Throw New ArgumentException(ERR_0039, "controlInfo")
        End If

        ' With a single link, UBound is 0, so the first link is also the last.
        toLinkIndex = UBound(linkInfos) 'Letzte Verknüpfung möglicherweise ist die 1. = 0!!!
        tableName = linkInfos(toLinkIndex).NachTab
        keyColName = linkInfos(toLinkIndex).NachTabKey

        Dim linkBoxSelName As String = GetSelectionNameControl(controlInfo)
        ' The link box works on a temp copy of the last link's target table, built with
        ' DataGis.RowId.
        DataGis.CreateTempTable(tableName, linkBoxSelName, DataGis.RowId)
        returnValue = DataGis.Table(linkBoxSelName).GetDataTable()

        ' A key column that is not auto-increment is made auto-increment for rows the user adds,
        ' and read-only. For example, a maximum key of 41 gives seed 42, and an empty table gives
        ' seed 1.
        If Not returnValue.Columns(keyColName).AutoIncrement Then
            ' Setting Seed and Step for Linkbox-Autoincrement-Column
            ' just in case the user adds new records.
            returnValue.Columns(keyColName).DefaultValue = Nothing
            returnValue.Columns(keyColName).AutoIncrement = True
            lbMaxKey = returnValue.Compute("max(" & keyColName & ")", Nothing)
            If IsDBNull(lbMaxKey) OrElse lbMaxKey Is Nothing Then
                returnValue.Columns(keyColName).AutoIncrementSeed = 1
            Else
                returnValue.Columns(keyColName).AutoIncrementSeed = CInt(lbMaxKey) + 1
            End If
            returnValue.Columns(keyColName).AutoIncrementStep = 1
            returnValue.Columns(keyColName).ReadOnly = True
        End If

        Return returnValue
    End Function
    ''' <summary>
    ''' Saves the edited link box table into the base table behind its temp name, then raises
    ''' RefreshData for each LinkBox of this dialog so each one is read again.
    ''' </summary>
    Public Sub SetLinkBoxDataTable(ByVal controlInfo As GcfControlInfo, ByVal dtLinkBox As DataTable) _
            Implements IKarteiBl.SetLinkBoxDataTable

        DataGis.Table(SelectionNameManager.GetBaseTableName(dtLinkBox.TableName)).SaveDataTable(dtLinkBox)
        Dim controlInfos As GcfControlInfo() = Gcf.GetAllControlInfosByTyp(DlgInfo.Id, "LinkBox")
        If controlInfos IsNot Nothing Then
            For Each ctlInfo In controlInfos
                'Linkboxen NeuLaden, da temporäre Selektionstabelle hier weggeworfen wird
                RaiseEvent RefreshData(ctlInfo.Id)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the current value of a LinkBox control (db column of the corresponding table must be a numeric)
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <returns></returns>
    ''' <remarks>Should be  used for LinkBox only</remarks>
    Public Function GetLinkBoxCurrentValue(ByVal controlInfo As GcfControlInfo) As Integer Implements IKarteiBl.GetLinkBoxCurrentValue

        ' Val yields 0 for an empty or non-numeric cell, and the result is rounded to an Integer.
        Dim value As Integer

        value = Val(GetCurrentValue(controlInfo.DbSpalte))

        Return value

    End Function
    ''' <summary>
    ''' Does nothing when the value is unchanged. Otherwise it writes the value, saves with
    ''' LinkBox_Validation as sender, rebuilds the box's selection only if the save was not
    ''' cancelled, and refreshes the box either way.
    ''' </summary>
    Public Sub SetLinkBoxCurrentValue(ByVal controlInfo As GcfControlInfo, ByVal newValue As Integer, _
                                      ByRef exceptionMsg As String) Implements IKarteiBl.SetLinkBoxCurrentValue

        Dim linkBoxValue As Integer
        Dim saveArgs As IKarteiBl.SaveDataEventArgs

        linkBoxValue = GetLinkBoxCurrentValue(controlInfo)

        If linkBoxValue <> newValue Then
            SetCurrentValue(controlInfo.DbSpalte, newValue.ToString(), exceptionMsg)
            saveArgs.SenderFunction = IKarteiBl.SenderFunctionEnum.LinkBox_Validation
            SaveData(True, saveArgs)

            If saveArgs.Cancel = False Then
                ' Alle Controls vor Veränderung von LinkBox-Value neu initialisieren.
                ' Hat sich die Selektion nach dem Speichern geändert, bleibt die LinkBox-Selection
                ' sonst erhalten. Diese wird aus der RowID gebildet. D.h. LinkBox wird nicht mehr neu aufgebaut!
                CreateSingleControlSelection(controlInfo)
            End If

            RaiseEvent RefreshData(controlInfo.Id)
        End If
    End Sub
    Public Function GetLinkBoxValues(ByVal controlInfo As GcfControlInfo) As DataTable Implements IKarteiBl.GetLinkBoxValues

        Dim tabelle As String
        Dim ds As DataTable

        ' The selection is rebuilt before each read, so the cached table under this name reflects
        ' the current record.
        CreateSingleControlSelection(controlInfo)
        tabelle = Me.GetSelectionNameControl(controlInfo)
        ds = KarteiDataSet.Tables(tabelle)

        If ds Is Nothing Then
            ds = Me.GetSelectionValues(controlInfo)
        End If

        Return ds

    End Function
#End Region

End Class
End Namespace
