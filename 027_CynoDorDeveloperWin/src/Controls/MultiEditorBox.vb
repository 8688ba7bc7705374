' Shows one tab per selection table of a Kartei, each holding either a document grid or a plain
' record grid, and keeps each tab header showing its row count. InitializeControl builds the tabs
' and grids once and names each grid "grd" plus the tab key; later code finds the grid by that
' name. InitializeData clears every tab and sets its count, then loads only the selected tab, and
' the other tabs load when they are activated. Grid events open document or record dialogs. After
' a record dialog closes, the selection is rebuilt through MeBoxBL and the affected tab is
' reloaded.
Imports CynoDor.Developer.Win.Dialogs
Imports CynoDor.Win.Dialogs.DocumentDLG
Imports CynoDor.Win.Controls
Imports CynoDor.Contracts.Data.Tables
Imports Infragistics.Win.UltraWinTabControl

Namespace Controls

    Friend Class MultiEditorBox
        Inherits BaseBox
        Implements IDeveloperDataControl

#Region "Properties"


        ''' <summary>
        ''' Business logic for this box, taken from the KarteiBL passed to the constructor; the
        ''' table, tab and dialog lookups go through it.
        ''' </summary>
        Private Property MeBoxBL As MultiEditorBoxBL

#End Region
#Region "Constructor"

        Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL, BoxTyp.MultiEditorBox)
            Try
                ' This call is required by the Windows Form Designer.
                InitializeComponent()

                ' Add any initialization after the InitializeComponent() call.
                MeBoxBL = karteiBL.MultiEditorBoxBL
                ' Must run after MeBoxBL is assigned, because building the tabs reads the
                ' selection list from it.
                InitializeControl()

            Catch ex As Exception
                ' Any failure during construction is rethrown as a DeveloperException that carries
                ' the control info.
                Throw New Fehler.DeveloperException(ctlInfo, ex)
            End Try
        End Sub

#End Region
#Region "Initialize Controls"

        Private Sub InitializeControl()
            tabCtl.ViewStyle = GetTabBoxStyle()
            tabCtl.Dock = DockStyle.Fill

            ' One tab per selection table; the table name becomes the tab key, which the grid
            ' name, SetTabHeader and InitData rely on.
            For Each selectionTableName As String In MeBoxBL.SelectionList
                Dim tab As UltraTab = tabCtl.Tabs.Add(selectionTableName)

                Dim selectionTemptableName As String = MeBoxBL.GetSelectionTempTableName(selectionTableName)
                ' Adding stays allowed unless a kfe link row exists and the table is both open and
                ' writable; with no link row, any other link type, or a closed or read-only table,
                ' it stays true.
                Dim allowAdd As Boolean = True
                Dim linkRow As DataRow = MeBoxBL.GetLinkRowByBaseTable(selectionTableName)
                If linkRow IsNot Nothing Then
                    Dim linkVerbindung As String = linkRow("Verbindung").ToString.Trim
                    If linkVerbindung.IsEqual(ILink.LinkVerbindung.kfe.ToString, True) Then
                        If MeBoxBL.TableIsOpen(selectionTableName) Then
                            If Not MeBoxBL.TableIsReadonly(selectionTableName) Then
                                allowAdd = False
                            End If
                        End If
                    End If
                End If
                ' The grid type is chosen from the Kartei type of the temporary selection table;
                ' InitData later chooses again and casts to that type, so both choices must agree
                ' or the cast fails.
                Select Case MeBoxBL.GetKarteityp(selectionTemptableName)
                    Case MultiEditorBoxBL.KarteiTyp.DocumentGrid
                        Dim grd As New BaseDocumentGrid With {.HiddenColName = KarteiBL.DataGIS.KeyColName, .Dock = DockStyle.Fill}
                        grd.InitCtlLayout(allowAdd, True, False, True)

                        AddHandler grd.AddNewDocument, AddressOf GridAddNewDocument
                        ' File requests from the grid are answered by MeBoxBL directly, not by
                        ' this control.
                        AddHandler grd.GetDocumentFile, AddressOf MeBoxBL.GetDocumentBoxFile
                        AddHandler grd.EditDocument, AddressOf EditDocumentEvent
                        AddHandler grd.RowCountChanged, AddressOf RowCountChanged
                        ' This name is the only link between a tab and its grid; every later
                        ' lookup uses "grd" & tab.Key.
                        grd.Name = "grd" & selectionTableName

                        tab.TabPage.Controls.Add(grd)
                    Case Else
                        Dim at As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.MultiEditorGrid)
                        Dim grd As New BaseGrid(at.Font, at.ForeColor) With {.Dock = DockStyle.Fill}

                        grd.InitCtlLayout(allowAdd, True, False, True)
                        AddHandler grd.RowEditEvent, AddressOf EditHandlerDlg
                        AddHandler grd.AddEvent, AddressOf AddEventHandlerDlg
                        grd.Name = "grd" & selectionTableName

                        tab.TabPage.Controls.Add(grd)
                End Select
            Next
            ' With no selection tables the whole box is hidden instead of showing an empty tab
            ' control.
            If tabCtl.Tabs.Count = 0 Then
                Visible = False
            End If
        End Sub

#End Region

#Region "IDeveloperDataControl"

        Private Sub InitializeData() Implements IDeveloperDataControl.InitializeData
            Try
                If tabCtl.Tabs.Count > 0 Then
                    For Each curTab As UltraTab In tabCtl.Tabs
                        InitializeSingleTabPage(curTab)
                    Next
                    ' Only the selected tab gets data here; the other tabs keep their counts and
                    ' an unbound grid until TabCtlActiveTabChanged loads them.
                    InitData(tabCtl.SelectedTab)
                End If
            Catch ex As Exception
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
        End Sub

        Private Sub InitializeSingleTabPage(ByRef tab As UltraTab)
            ' The header count comes from MeBoxBL while the grid itself is left unbound.
            Dim rowCnt As Integer = MeBoxBL.GetDataTableRowCount(tab.Key)
            SetTabHeader(tab, rowCnt)
            ' Either grid type is unbound; if no control has that name, neither test matches and
            ' nothing is changed.
            If TypeOf tab.TabPage.Controls("grd" & tab.Key) Is BaseGrid Then
                Dim grd As BaseGrid = CType(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
                grd.DataSource = Nothing
            ElseIf TypeOf tab.TabPage.Controls("grd" & tab.Key) Is BaseDocumentGrid Then
                Dim grd As BaseDocumentGrid = CType(tab.TabPage.Controls("grd" & tab.Key), BaseDocumentGrid)
                grd.DataSource = Nothing
            End If
        End Sub

        Public Sub ResetData() Implements IDeveloperDataControl.ResetData
            For Each curTab As UltraTab In tabCtl.Tabs
                ResetDataSingleTabPage(curTab)
            Next
        End Sub

        Private Sub ResetDataSingleTabPage(ByRef tab As UltraTab)
            ' The Controls lookup yields Nothing when no control has that name, and then only the
            ' header is blanked; otherwise the grid is unbound and the header shows zero, e.g. key
            ' Orders becomes "Orders (0)".
            Dim grd As BaseGrid = CType(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
            If grd Is Nothing Then
                tab.Text = ""
            Else
                grd.DataSource = Nothing
                SetTabHeader(tab, 0)
            End If
        End Sub

#End Region

#Region "Document Methods"

        ''' <summary>
        ''' A negative count shows the bare key; zero or more is added in brackets, so key Orders
        ''' with count 3 reads "Orders (3)".
        ''' </summary>
        Private Sub SetTabHeader(ByRef tab As UltraTab, count As Integer)
            If count < 0 Then
                tab.Text = tab.Key
            Else
                tab.Text = tab.Key & " (" & count & ")"
            End If
        End Sub

        Private Sub GridAddNewDocument(ByRef docData As DocumentData, selectionTableName As String)
            ' The new entry is registered with MeBoxBL before the DocumentData is built for the
            ' grid.
            MeBoxBL.AddDocumentBoxValue(selectionTableName)
            Dim lbl1Text As String = Lbl1.Text
            If lbl1Text.IsEmpty Then 'Nur um Text ableiten zu können falls tTextSpalte nicht gefüllt
                ' The fallback uses the selected tab's text, which already contains the count,
                ' e.g. "Karteikarte Orders (3)".
                lbl1Text = String.Format("Karteikarte {0}", tabCtl.SelectedTab.Text)
            End If
            SetDocumentDataEvent(docData, selectionTableName, lbl1Text, False)
        End Sub

        Private Sub EditDocumentEvent(ByRef docData As DocumentData, selectionTableName As String)
            Dim lbl1Text As String = Lbl1.Text
            If lbl1Text.IsEmpty Then 'Nur um Text ableiten zu können falls tTextSpalte nicht gefüllt
                lbl1Text = String.Format("Karteikarte {0}", tabCtl.SelectedTab.Text)
            End If
            SetDocumentDataEvent(docData, selectionTableName, lbl1Text, True)
        End Sub

        Private Sub SetDocumentDataEvent(ByRef docData As DocumentData, selectionTableName As String, lbl1Text As String, setDelete As Boolean)
            ' docData is replaced rather than modified and goes back to the grid through ByRef;
            ' the path is the base table's folder under the table path with a trailing separator,
            ' e.g. table path P and base name Docs give P\Docs\.
            docData = New DocumentData With {.Path = IO.Path.Combine(MeBoxBL.GetTablePath(selectionTableName), MeBoxBL.GetBaseTableName(selectionTableName) & "\")}
            Dim isReadOnly As Boolean = MeBoxBL.TableIsReadonly(selectionTableName)
            docData.AllowEdits = Not isReadOnly
            docData.Caption = lbl1Text
            ' AllowDelete is set only for edits; a new document keeps the DocumentData default.
            If setDelete Then docData.AllowDelete = Not isReadOnly
        End Sub

        Private Sub RowCountChanged(count As Integer)
            ' The active tab's header is updated, so this assumes the grid that raised the event
            ' is on that tab.
            SetTabHeader(tabCtl.ActiveTab, count)
        End Sub

#End Region

#Region "Edit or Add Row Handling"

        Private Sub EditHandlerDlg(index As Integer, columnKey As String, ctlSelectionName As String, currentRow As DataRow)
            Dim kartei As Dialogs.KarteiDlg = Nothing
            Try
                Dim kt As MultiEditorBoxBL.KarteiTyp = MeBoxBL.GetKarteityp(ctlSelectionName)
                ' Only Karteikarte and Dialog types open a dialog; for any other type the
                ' selection is still rebuilt and the tab reloaded.
                If kt = MultiEditorBoxBL.KarteiTyp.Karteikarte OrElse kt = MultiEditorBoxBL.KarteiTyp.Dialog Then
                    Dim sharedKarteiBL As KarteiBL = MeBoxBL.GetKarteiBL(index, ctlSelectionName, kt)
                    ' If there is no KarteiBL for this row, nothing is shown and the tab is not
                    ' refreshed.
                    If sharedKarteiBL Is Nothing Then Exit Sub
                    kartei = New Dialogs.KarteiDlg(sharedKarteiBL)
                    kartei.InitDlg()
                    ' The dialog is modal, so the selection is rebuilt only after it closes.
                    kartei.ShowDialog()
                End If
                MeBoxBL.CreateNewSelection(ctlSelectionName)

                Dim tableName As String = MeBoxBL.GetBaseTableName(ctlSelectionName)
                ' The tab is found by its base table name, so that name must equal the key the tab
                ' was created with.
                Dim tempTab As UltraTab = tabCtl.Tabs(tableName)

                InitData(tempTab)

            Finally
                ' The dialog is disposed whether or not the refresh succeeded; exceptions still
                ' propagate, because there is no Catch.
                If kartei IsNot Nothing Then
                    kartei.Dispose()
                    kartei = Nothing
                End If
            End Try
        End Sub

        Private Sub AddEventHandlerDlg(ctlSelectionName As String)
            Dim kartei As Dialogs.KarteiDlg = Nothing
            Try
                Dim karteiTyp As MultiEditorBoxBL.KarteiTyp = MeBoxBL.GetKarteityp(ctlSelectionName)
                'Kartei in neuem Modus starten:  abtestmodus , karteiinfo = ohne verbindung        
                Dim aviewKarteiBL As KarteiBL = MeBoxBL.GetMultieditorBoxKarteiBL(ctlSelectionName, karteiTyp)
                ' If MeBoxBL returns no KarteiBL for a new entry, the add stops here without a
                ' dialog or a refresh.
                If aviewKarteiBL Is Nothing Then
                    Exit Sub
                End If
                kartei = New Dialogs.KarteiDlg(aviewKarteiBL)
                kartei.InitDlg()
                kartei.ShowDialog()

                ' The selection is rebuilt after the modal dialog closes, so the reload reflects
                ' what was done in it.
                MeBoxBL.CreateNewSelection(ctlSelectionName)

                Dim tableName As String = MeBoxBL.GetBaseTableName(ctlSelectionName)
                Dim tempTab As UltraTab = tabCtl.Tabs(tableName)
                InitData(tempTab)
            Finally
                If kartei IsNot Nothing Then
                    kartei.Dispose()
                    kartei = Nothing
                End If
            End Try
        End Sub

#End Region

#Region "Events"

        Private Sub TabCtlActiveTabChanged(ByVal sender As Object, e As ActiveTabChangedEventArgs) Handles tabCtl.ActiveTabChanged
            Try
                Cursor = Cursors.WaitCursor
                'Karteikarte Tab

                InitData(e.Tab)
            Catch ex As Exception
                ' Load errors are shown to the user instead of leaving the event handler; Finally
                ' restores the cursor either way.
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub InitData(tab As UltraTab)
            If tab Is Nothing Then Exit Sub

            Dim selectionTemptableName As String = MeBoxBL.GetTempTableName(tab.Key)
            ' A tab whose key has no temporary selection table is skipped, and its grid keeps its
            ' current content.
            If selectionTemptableName Is Nothing Then
                Exit Sub
            End If
            Dim dt As DataTable
            ' Document tabs read the document table and all others the dialog table; a Nothing
            ' result leaves the tab unchanged.
            Select Case MeBoxBL.GetKarteityp(selectionTemptableName)
                Case MultiEditorBoxBL.KarteiTyp.DocumentGrid
                    Dim grd As BaseDocumentGrid = CType(tab.TabPage.Controls("grd" & tab.Key), BaseDocumentGrid)
                    dt = MeBoxBL.GetDataTableDocuByBaseName(tab.Key)
                Case Else
                    Dim grd As BaseGrid = CType(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
                    dt = MeBoxBL.GetDataTableDlgByBaseName(tab.Key)
            End Select
            If dt IsNot Nothing Then InitData(tab, dt)
        End Sub

        Private Sub InitData(tab As UltraTab, dt As DataTable)
            ' The Kartei type is taken here from the table's own name, which must give the same
            ' type as the temporary name the caller used.
            Dim selectionName As String = dt.TableName
            ' Aliases are applied to the column captions before the table is bound to either grid
            ' type.
            MeBoxBL.SetColumnCaptionsWithAlias(dt, tab.Key)
            Select Case MeBoxBL.GetKarteityp(selectionName)
                Case MultiEditorBoxBL.KarteiTyp.DocumentGrid
                    Dim cols As List(Of GcfDialogInfo.Column) = MeBoxBL.GetDocumentBoxColumns(selectionName)

                    Dim grd As BaseDocumentGrid = CType(tab.TabPage.Controls("grd" & tab.Key), BaseDocumentGrid)
                    Dim baseTableName As String = KarteiBL.GetBaseTableNameFromSelectionName(dt.TableName)
                    Dim colsBaseGrid As List(Of BaseGrid.Column) = Nothing
                    ' Without configured columns, Nothing is passed to the document grid's
                    ' InitializeData.
                    If cols.IsNotNull Then
                        ' Each configured column is copied into a BaseGrid.Column, keeping only
                        ' its name, alias and format.
                        colsBaseGrid = cols.Select(Function(col As GcfDialogInfo.Column) New BaseGrid.Column With {.Name = col.Name, .Alias = col.Alias, .Format = col.Format}).ToList
                    End If
                    grd.InitializeData(dt, baseTableName, colsBaseGrid, KarteiBL.DataGIS)
                Case Else
                    Dim grd As BaseGrid = CType(tab.TabPage.Controls("grd" & tab.Key), BaseGrid)
                    grd.DataSource = dt
            End Select
            ' The header now shows the loaded row count, replacing the count set by
            ' InitializeSingleTabPage.
            SetTabHeader(tab, dt.Rows.Count)
        End Sub

#End Region

    End Class

End Namespace
