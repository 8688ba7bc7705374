' Shows each table of a DataSet on its own grid tab, with buttons to save, export, browse and
' close. InitTabPages builds one UltraGridTab and one grid per table, and wires the layout and
' cell-update handlers. Editing a cell enables Save. Save and Close use the optional GIS data
' object to match each DataTable to a GIS table by name. The Excel export reads the tables back
' through the tabs. Every handler except the map button reports exceptions through the application
' message service.
Imports CynoDor.Developer.Win
Imports System.Windows.Forms
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Shared.Tools.Xlsx
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports CynoDor.Resources.Resources
Imports CynoDor.Developer.Win.Dialogs

Namespace Global.CynoDor.Win.Dialogs
Public Class DataGridViewer
    Inherits BaseDLG

#Region "   Felder  "
    ''' <summary>
    ''' Tab that keeps its DataTable and uses the table name as its key.
    ''' </summary>
    Private Class UltraGridTab
        Inherits UltraTab

        Private ReadOnly _data As DataTable
        Private WithEvents _ultraGrid As UltraGrid

        Public Sub New(ByVal dt As DataTable)
            _data = dt
            Key = dt.TableName
            ' Expects the table name to contain "Wahl" with at least one character before it; for
            ' "Kunden_Wahl" IndexOf gives 7, Remove(6) keeps "Kunden" as the caption.
            Text = dt.TableName.Remove(dt.TableName.IndexOf("Wahl") - 1)
        End Sub

        Public ReadOnly Property Data As DataTable
            Get
                Return _data
            End Get
        End Property

        Public ReadOnly Property AllowNew As Boolean
            Get
                Return Data.DefaultView.AllowNew
            End Get
        End Property

        Public ReadOnly Property HasChanges As Boolean
            Get
                ' GetChanges returns Nothing when the table has no added, modified or deleted
                ' rows.
                Return _data.GetChanges() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property UltraGrid As UltraGrid
            Get
                ' Finds the first UltraGrid on the tab page and caches it. If no grid has been
                ' added yet, it stays Nothing and the search runs again on the next access.
                If _ultraGrid Is Nothing Then
                    For Each c In TabPage.Controls
                        Dim grid As UltraGrid = TryCast(c, UltraGrid)
                        If grid IsNot Nothing Then
                            _ultraGrid = grid
                            Exit For
                        End If
                    Next
                End If
                Return _ultraGrid
            End Get
        End Property
    End Class
    Private ReadOnly _dataSet As DataSet
    ''' <summary>
    ''' Stays Nothing with the single-argument constructor, so Save and Close then skip all GIS
    ''' work.
    ''' </summary>
    Private ReadOnly _dataGis As IGisData
#End Region

#Region "   Konstruktor "
    Public Sub New(ByVal ds As DataSet)
        InitializeComponent()

        Try
            _dataSet = ds
            InitTabPages()
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Public Sub New(ByVal ds As DataSet, ByVal dataGis As IGisData)
        InitializeComponent()

        Try
            _dataSet = ds
            _dataGis = dataGis
            InitTabPages()
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

#End Region

#Region "   Properties  "

#End Region

#Region "   Methoden    "
    Private Sub InitTabPages()
        ' Each table gets its own tab and grid. The tab is added before the grid, so the grid can
        ' be placed on the tab's page.
        For Each dt As DataTable In _dataSet.Tables
            Dim uTab As New UltraGridTab(dt)
            UltraTabControl.Tabs.Add(uTab)

            Dim grid As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = dt, .UpdateMode = UpdateMode.OnUpdate}

            With grid
                .ResetDisplayLayout()
                ' Shows a template row for new records only when the table's default view allows
                ' adding rows.
                If dt.DefaultView.AllowNew Then .DisplayLayout.Override.AllowAddNew = AllowAddNew.TemplateOnBottom
                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortSingle

                AddHandler .InitializeLayout, AddressOf UltraGridInitializeLayout
                AddHandler .AfterCellUpdate, AddressOf UltraGridAfterCellUpdate

                uTab.TabPage.Controls.Add(grid)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Returns False when the user cancels, leaving alle unchanged. On OK, the first radio button
    ''' selects only the active tab, and anything else selects all tabs.
    ''' </summary>
    Private Function AskActiveOrAll(ByVal title As String, ByRef alle As Boolean) As Boolean
        Dim text1 = DLG_0365
        Dim text2 = DLG_0366

        Dim dlg = New CurrentOrAllSelectorDLG(text1, text2)
        dlg.Text = title

        Dim _dialog1 As DialogResult = dlg.ShowDialog()

        If _dialog1 <> DialogResult.OK Then
            Return False
        End If

        If dlg.rdo1.Checked Then
            alle = False
        Else
            alle = True
        End If

        Return True
    End Function

    Private Sub UltraGridAfterCellUpdate(ByVal sender As Object, ByVal e As CellEventArgs)
        Try
            ' Enables Save only when the edit actually changed the cell's data.
            If e.Cell.DataChanged Then
                cmdSave.Enabled = True
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

#End Region

#Region "   Events  "
    Private Sub CmdCloseClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Try
            ' Closes the GIS table that has the same name as each shown DataTable before the
            ' dialog closes.
            If _dataGis IsNot Nothing Then
                For Each dt As DataTable In _dataSet.Tables
                    _dataGis.Table(dt.TableName).Close()
                Next
            End If

            MyBase.Close()
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub CmdSaveClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
        Try
            For Each dt As DataTable In _dataSet.Tables
                ' Writes back only tables that have changes. Save is disabled only if every write
                ' succeeds, because an exception skips that step.
                If _dataGis IsNot Nothing AndAlso DataTools.DataTableHasChanges(dt) Then
                    _dataGis.Table(dt.TableName).SaveDataTable(dt)
                End If
            Next
            cmdSave.Enabled = False
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub CmdMapWindowsClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMapWindows.Click
        Dim dataGisMI As Global.CynoDor.Gis.MapInfo.Data = _dataGis.ToMIDataGis
        ' Returns without action when the GIS data has no MapInfo form. Otherwise it opens a
        ' browser window for each table that is open there.
        If dataGisMI.IsNull Then
            Return
        End If
        For Each dt As DataTable In _dataSet.Tables
            If dataGisMI.Table(dt.TableName).Open Then
                dataGisMI.Mido("Browse * FROM " & dt.TableName)
            End If
        Next
    End Sub

    Private Sub CmdExcelExportClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExcelExport.Click
        Dim alle As Boolean

        Try
            If AskActiveOrAll(DLG_0233, alle) Then
                Dim xls As New XlsxExporter
                If alle Then
                    ' The tabs come from InitTabPages, so each one can be treated as an
                    ' UltraGridTab.
                    For Each uTab As UltraGridTab In UltraTabControl.Tabs
                        ' Hidden columns are removed so the exported file matches what the grid
                        ' shows.
                        xls.Add(BaseDataGis.RemoveHiddenColumns(uTab.Data))
                    Next
                Else
                    Dim uTab As UltraGridTab = CType(UltraTabControl.SelectedTab, UltraGridTab)
                    xls.Add(BaseDataGis.RemoveHiddenColumns(uTab.Data))
                End If
                xls.OpenFile()
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub CmdHelpClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHelp.Click
        Try

        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub UltraGridInitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
        For Each col As UltraGridColumn In e.Layout.Bands(0).Columns
            ' The column key is lowercased before the lookup, so the hidden-column list must hold
            ' lowercase names; only the root band is checked.
            If BaseDataGis.HiddenColumns.Contains(col.Key.ToLower) Then
                col.Hidden = True
            End If
        Next
    End Sub
#End Region

End Class
End Namespace
