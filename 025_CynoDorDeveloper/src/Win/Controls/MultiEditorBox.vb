' Shows one tab per entry of MeBoxBL.SelectionList. Each tab holds a grid named "grd" plus the tab
' key: a BaseDocumentGrid when the tab's temp table is of type Dokumentenverwaltung, otherwise a
' BaseGrid. Data loads lazily. InitializeData clears every grid and labels each tab with a row
' count, then fills only the selected tab; switching tabs fills the newly active one. Edit and add
' events open a KarteiDlg, rebuild the selection and reload the affected tab. Tab captions read
' "key (count)".
Imports CynoDor.Win.Controls
Imports CynoDor.Win.Dialogs
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Win
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Win.Dialogs.DocumentDLG
Imports Infragistics.Win.UltraWinTabControl

Namespace Win.Controls
Friend Class MultiEditorBox
  Inherits BaseBox
  Implements IDeveloperDataControl

  ''' <summary>
  ''' Assigned once in the constructor from karteiBL.MultiEditorBoxBL; every table lookup, type
  ''' check and data fetch in this control goes through it.
  ''' </summary>
  Private Property MeBoxBL As MultiEditorBoxBL

#Region "Init"
  Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
    ' Any failure while building the tabs is rethrown as a DeveloperException carrying the control
    ' info, so the failing control can be identified.
    MyBase.New(ctlInfo, karteiBL, BoxTyp.MultiEditorBox)
    Try
      InitializeComponent()
      ' Must be set before InitializeControl, which reads SelectionList and table metadata through
      ' it.
      MeBoxBL = karteiBL.MultiEditorBoxBL
      InitializeControl()
    Catch ex As Exception
      Throw New Fehler.DeveloperException(ctlInfo, ex)
    End Try
  End Sub

  ''' <summary>
  ''' Builds the tabs and grids only; no data is bound here, and that waits for InitializeData or a
  ''' tab change.
  ''' </summary>
  Private Sub InitializeControl()
    tabCtl.ViewStyle = GetTabBoxStyle()
    tabCtl.Dock = DockStyle.Fill
    For Each table As String In MeBoxBL.SelectionList
      Dim tab As UltraTab = tabCtl.Tabs.Add(table)
      Dim tempTableName = MeBoxBL.GetSelectionTempTableName(table)
      ' Tabs start read-only and become writable only if four things hold: a link row exists, its
      ' Verbindung equals the SetReadonly link name, the table is open, and the table is not
      ' itself read-only.
      Dim [readOnly] = True
      Dim linkRow = MeBoxBL.GetLinkRowByBaseTable(table)
      If linkRow IsNot Nothing AndAlso linkRow("Verbindung").ToString.Trim.IsEqual(ILink.LinkVerbindung.SetReadonly.ToString, True) AndAlso MeBoxBL.TableIsOpen(table) AndAlso Not MeBoxBL.TableIsReadonly(table) Then
        [readOnly] = False
      End If

      ' The grid type is chosen from the temp table name, while the tab key stays the base table
      ' name.
      Select Case MeBoxBL.GetKarteityp(tempTableName)
        Case MultiEditorBoxBL.KarteiTyp.Dokumentenverwaltung
          ' HiddenColName is set to the GIS key column so that column is kept out of view in the
          ' document grid.
          Dim ctl = New BaseDocumentGrid() With {.HiddenColName = KarteiBL.DataGis.KeyColName, .Dock = DockStyle.Fill}
          ctl.InitCtlLayout([readOnly], True, False, True)

          AddHandler ctl.AddNewDocument, AddressOf GridAddNewDocument
          AddHandler ctl.GetDocumentFile, AddressOf MeBoxBL.GetDocumentBoxFile
          AddHandler ctl.EditDocument, AddressOf EditDocumentEvent
          AddHandler ctl.RowCountChanged, AddressOf RowCountChanged

          ' The name "grd" & key is how InitData, InitializeSingleTabPage and
          ' ResetDataSingleTabPage find the grid again, so both must stay in step.
          ctl.Name = "grd" & table
          tab.TabPage.Controls.Add(ctl)
        Case Else
          Dim devStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Caption)
          Dim ctl = New BaseGrid(devStyle.Font, devStyle.ForeColor) With {.Dock = DockStyle.Fill}
          ctl.InitCtlLayout([readOnly], True, False, True)
          AddHandler ctl.RowEditEvent, AddressOf EditHandlerDlg
          AddHandler ctl.AddEvent, AddressOf AddEventHandlerDlg
          ctl.Name = "grd" & table
          tab.TabPage.Controls.Add(ctl)
      End Select
    Next

    ' With nothing selected there are no tabs, so the whole box is hidden instead of showing an
    ' empty tab control.
    If tabCtl.Tabs.Count = 0 Then Visible = False

  End Sub

  ''' <summary>
  ''' Every grid is unbound and headed with its row count first. After that, only the selected tab
  ''' gets data; the others fill when activated through TabCtlActiveTabChanged.
  ''' </summary>
  Private Sub IDeveloperDataControl_InitializeData() Implements IDeveloperDataControl.InitializeData
    Try
      If tabCtl.Tabs.Count > 0 Then
        Dim enumerator As UltraTabsCollection.TabEnumerator = tabCtl.Tabs.GetEnumerator()
        Dim currentTab As UltraTab
        While enumerator.MoveNext()
          currentTab = enumerator.Current
          InitializeSingleTabPage(currentTab)
        End While

        InitData(tabCtl.SelectedTab)
      End If
    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub
#End Region

#Region "Get Datatable and Fill Datagrid"

#Region "Caption SAWG"
  ''' <summary>
  ''' With a row count of 5 the header becomes "key (5)". A negative count leaves just the key, as
  ''' handled in SetTabHeader.
  ''' </summary>
  Private Sub InitializeSingleTabPage(ByRef tab As UltraTab)
    Dim rowcount As Integer = MeBoxBL.GetDataTableRowCount(tab.Key)
    SetTabHeader(tab, rowcount)

    If TypeOf tab.TabPage.Controls("grd" & tab.Key) Is BaseGrid Then
      Dim ctl As BaseGrid = DirectCast(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
      ctl.DataSource = Nothing
    ElseIf TypeOf tab.TabPage.Controls("grd" & tab.Key) Is BaseDocumentGrid Then
      Dim ctl As BaseDocumentGrid = DirectCast(tab.TabPage.Controls("grd" & tab.Key), BaseDocumentGrid)
      ctl.DataSource = Nothing
    End If
  End Sub

  Public Sub ResetData() Implements IDeveloperDataControl.ResetData
    Dim enumerator As UltraTabsCollection.TabEnumerator = tabCtl.Tabs.GetEnumerator()
    Dim currentTab As UltraTab
    While enumerator.MoveNext()
      currentTab = enumerator.Current
      ResetDataSingleTabPage(currentTab)
    End While
  End Sub

  ''' <summary>
  ''' A tab whose grid cannot be found gets an empty caption. Otherwise the grid is unbound and the
  ''' header shows a count of 0.
  ''' </summary>
  Private Sub ResetDataSingleTabPage(ByRef tab As UltraTab)
    Dim ctl As BaseGrid = DirectCast(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
    If ctl Is Nothing Then
      tab.Text = ""
      Exit Sub
    End If
    ctl.DataSource = Nothing
    SetTabHeader(tab, 0)
  End Sub

  ''' <summary>
  ''' Negative counts mean no count is shown. For example, key "T1" with -1 gives "T1", and with 3
  ''' gives "T1 (3)".
  ''' </summary>
  Private Sub SetTabHeader(ByRef tab As UltraTab, count As Integer)
    If count < 0 Then
      tab.Text = tab.Key
      Exit Sub
    End If

    tab.Text = tab.Key & " (" & count & ")"
  End Sub
#End Region

#Region "Document Grid"

  ''' <summary>
  ''' The document box value is registered before the DocumentData is built. A new document never
  ''' sets AllowDelete; only the edit path does.
  ''' </summary>
  Private Sub GridAddNewDocument(ByRef docData As DocumentData, selectionTableName As String)
    MeBoxBL.AddDocumentBoxValue(selectionTableName)
    Dim lbl1Text = Lbl1.Text
    ' When Lbl1 is empty, the caption falls back to "Karteikarte " plus the selected tab's text,
    ' which includes its "(count)" suffix.
    If lbl1Text.IsEmpty Then lbl1Text = String.Format("Karteikarte {0}", tabCtl.SelectedTab.Text)
    SetDocumentDataEvent(docData, selectionTableName, lbl1Text, False)
  End Sub

  Private Sub EditDocumentEvent(ByRef docData As DocumentData, selectionTableName As String)
    Dim lbl1Text = Lbl1.Text
    If lbl1Text.IsEmpty Then lbl1Text = String.Format("Karteikarte {0}", tabCtl.SelectedTab.Text)
    SetDocumentDataEvent(docData, selectionTableName, lbl1Text, True)
  End Sub

  ''' <summary>
  ''' docData is replaced, not edited, and the ByRef parameter hands the new object back to the
  ''' raising grid. The path is the table path joined with the base table name plus a trailing
  ''' separator, so path P and base name B give "P\B\". Edits, and deletes when requested, are
  ''' allowed only if the table is not read-only.
  ''' </summary>
  Private Sub SetDocumentDataEvent(ByRef docData As DocumentData, selectionTableName As String, lbl1Text As String, setDelete As Boolean)
    docData = New DocumentData With {
      .Path = IO.Path.Combine(MeBoxBL.GetTablePath(selectionTableName), MeBoxBL.GetBaseTableName(selectionTableName) & "\")}
    Dim [readOnly] = MeBoxBL.TableIsReadonly(selectionTableName)
    docData.AllowEdits = Not [readOnly]
    docData.Caption = lbl1Text
    If setDelete Then docData.AllowDelete = Not [readOnly]

  End Sub

#End Region

#End Region

#Region "Event from Grid"

  ''' <summary>
  ''' Updates the header of whichever tab is active when the grid reports a new row count, then
  ''' assigns the same tab back as active.
  ''' </summary>
  Private Sub RowCountChanged(count As Integer)
    Dim tab = tabCtl.ActiveTab
    SetTabHeader(tab, count)
    tabCtl.ActiveTab = tab
  End Sub
  ''' <summary>
  ''' A KarteiDlg opens only for MultiEditor and Autokartei types; other types go straight to the
  ''' refresh. If GetKarteiBL returns Nothing, the method exits before refreshing. The Finally block
  ''' still disposes any dialog.
  ''' </summary>
  Private Sub EditHandlerDlg(index As Integer, columnKey As String, ctlSelectionName As String, currentRow As DataRow)
    Dim dlg As Dialogs.KarteiDlg = Nothing
    Try
      Dim kType = MeBoxBL.GetKarteityp(ctlSelectionName)
      Select Case kType
        Case MultiEditorBoxBL.KarteiTyp.MultiEditor, MultiEditorBoxBL.KarteiTyp.Autokartei
          Dim newKarteiBL = MeBoxBL.GetKarteiBL(index, ctlSelectionName, kType)
          If newKarteiBL Is Nothing Then Exit Sub
          dlg = New Dialogs.KarteiDlg(newKarteiBL)
          dlg.InitDlg()
          dlg.ShowDialog()
      End Select
      ' After the dialog, the selection is rebuilt and the tab is looked up by base table name, so
      ' tab keys must equal base table names for the reload to find it.
      MeBoxBL.CreateNewSelection(ctlSelectionName)
      Dim baseTable As String = MeBoxBL.GetBaseTableName(ctlSelectionName)
      Dim tab As UltraTab = tabCtl.Tabs(baseTable)
      InitData(tab)
    Finally
      If dlg IsNot Nothing Then
        dlg.Dispose()
        dlg = Nothing
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the edit path, this opens the dialog for any Kartei type. The refresh runs only when a
  ''' KarteiBL was returned.
  ''' </summary>
  Private Sub AddEventHandlerDlg(ctlSelectionName As String)
    Dim dlg As Dialogs.KarteiDlg = Nothing
    Try
      Dim newKarteiBL = MeBoxBL.GetMultieditorBoxKarteiBL(ctlSelectionName, MeBoxBL.GetKarteityp(ctlSelectionName))
      If newKarteiBL Is Nothing Then Exit Sub
      dlg = New Dialogs.KarteiDlg(newKarteiBL)
      dlg.InitDlg()
      dlg.ShowDialog()
      MeBoxBL.CreateNewSelection(ctlSelectionName)
      Dim baseTable As String = MeBoxBL.GetBaseTableName(ctlSelectionName)
      Dim tab As UltraTab = tabCtl.Tabs(baseTable)
      InitData(tab)
    Finally
      If dlg IsNot Nothing Then
        dlg.Dispose()
        dlg = Nothing
      End If
    End Try
  End Sub

#End Region

#Region "Work with Datatable"

  ''' <summary>
  ''' Errors here are shown to the user rather than thrown, and the cursor is restored in Finally,
  ''' even on failure.
  ''' </summary>
  Private Sub TabCtlActiveTabChanged(sender As Object, e As Infragistics.Win.UltraWinTabControl.ActiveTabChangedEventArgs) Handles tabCtl.ActiveTabChanged
    Try
      Cursor = Cursors.WaitCursor
      InitData(e.Tab)
    Catch ex As Exception
      Globals.Info.Message.Show(ex)
    Finally
      Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Stops quietly when there is no tab, no temp table name or no data table. The fetch method
  ''' depends on the type: the document variant for Dokumentenverwaltung, the dialog variant
  ''' otherwise.
  ''' </summary>
  Private Sub InitData(tab As UltraTab)
    If tab Is Nothing Then Exit Sub

    Dim selTabName = MeBoxBL.GetTempTableName(tab.Key)
    If selTabName Is Nothing Then Exit Sub
    Dim dt As DataTable
    Select Case MeBoxBL.GetKarteityp(selTabName)
      Case MultiEditorBoxBL.KarteiTyp.Dokumentenverwaltung
        Dim ctl As BaseDocumentGrid = DirectCast(tab.TabPage.Controls("grd" & tab.Key), BaseDocumentGrid)
        dt = MeBoxBL.GetDataTableDocuByBaseName(tab.Key)
      Case Else
        Dim ctl As BaseGrid = DirectCast(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
        dt = MeBoxBL.GetDataTableDlgByBaseName(tab.Key)
    End Select
    If dt Is Nothing Then Exit Sub
    InitData(tab, dt)
  End Sub
  ''' <summary>
  ''' Column captions are replaced by their aliases before binding. Document grids receive the
  ''' configured columns mapped to BaseGrid.Column, or Nothing when none are configured. Plain grids
  ''' bind the table directly. Either way, the header then shows the bound row count.
  ''' </summary>
  Private Sub InitData(tab As UltraTab, dt As DataTable)
    Dim selTabName As String = dt.TableName
    MeBoxBL.SetColumnCaptionsWithAlias(dt, tab.Key)
    Dim kType = MeBoxBL.GetKarteityp(selTabName)
    Select Case kType
      Case MultiEditorBoxBL.KarteiTyp.Dokumentenverwaltung
        ' Get Columns from gcf File
        Dim conInfoColumns = MeBoxBL.GetDocumentBoxColumns(selTabName)
        Dim ctl As BaseDocumentGrid = DirectCast(tab.TabPage.Controls("grd" & tab.Key), BaseDocumentGrid)
        ' The base table is derived from the data table's selection name, not from the tab key.
        Dim baseTable = KarteiBL.GetBaseTableNameFromSelectionName(dt.TableName)

        If conInfoColumns.IsNotNull Then
          ctl.InitializeData(dt, baseTable, conInfoColumns.Select(Function(col) New BaseGrid.Column() With {
                                                  .Name = col.Name,
                                                  .Alias = col.Alias,
                                                  .Format = col.Format}).ToList(),
                                                  KarteiBL.DataGis)
        Else
          ctl.InitializeData(dt, baseTable, Nothing, KarteiBL.DataGis)
        End If

      Case Else
        Dim ctl As BaseGrid = DirectCast(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
        ctl.DataSource = dt
    End Select
    SetTabHeader(tab, dt.Rows.Count)
  End Sub
#End Region
End Class
End Namespace
