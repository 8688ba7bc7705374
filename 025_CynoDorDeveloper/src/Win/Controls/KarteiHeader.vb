' Shows a drop-down header for a KarteiBL with one row per record; picking a row moves the
' business object to that record, and record changes in the business object select the matching
' row. Initialize decides visibility, loads up to 100 header rows at once, applies the configured
' captions and binds them. If more rows exist, it starts a background worker to load the full
' table; the completed handler rebinds and restores the active row. During that rebind,
' cmbHeader.Tag is set so that the selection handler does not fetch records.
Namespace Win.Controls
Partial Friend Class KarteiHeader
    Private WithEvents _karteiBL As KarteiBL
    Private _headerIsVisible As Boolean

    Friend Sub Initialize(ByVal bl As KarteiBL, ByVal colList As IEnumerable(Of Project.ManagementData.Config.GcfDialogInfo.Column))
        Globals.Info.Debug.Write("BEGIN", "KarteiHeader Initialize")

        _karteiBL = bl

        ' InitHeaderVisible must run first because it sets _headerIsVisible; when the header stays
        ' hidden, clearing the WithEvents field unhooks DataPositionChanged.
        InitHeaderVisible()
        If _headerIsVisible Then
            Dim moreRowsToLoad As Boolean

            ' TitleCol and LfdNrColumnName start as Nothing and are handed to the business object
            ' with the table request; InitHeaderData later uses them as display and running-number
            ' columns.
            Dim HeaderLoaderDaten As New HeaderLoaderData() With {.TitleCol = Nothing, .LfdNrColumnName = Nothing}
            With HeaderLoaderDaten
                .Dt = _karteiBL.GetFirstHeaderValues(.TitleCol, .LfdNrColumnName, 100, moreRowsToLoad)
            End With

            For Each Col As Project.ManagementData.Config.GcfDialogInfo.Column In colList
                ' Every column name in colList must exist in the loaded table, otherwise
                ' Columns(name) yields Nothing and setting Caption throws.
                HeaderLoaderDaten.Dt.Columns(Col.Name).Caption = Col.Alias
            Next Col

            InitHeaderData(HeaderLoaderDaten)
            ' The full load runs in the background only when the first request of 100 rows
            ' reported that more rows exist.
            If moreRowsToLoad Then bgwHeaderLoader.RunWorkerAsync()
        Else
            _karteiBL = Nothing
        End If

        Globals.Info.Debug.Write("END", "KarteiHeader Initialize")
    End Sub

    Friend ReadOnly Property HeaderIsVisible As Boolean
        Get
            Return _headerIsVisible
        End Get
    End Property

    Friend Sub CancelLoading()
        ' CancelAsync only sets CancellationPending; DoWork checks it after GetHeaderValues
        ' returns, so the completed handler sees Cancelled and skips the rebind.
        bgwHeaderLoader.CancelAsync()
    End Sub

#Region " Header-Combo "

    Private Sub InitHeaderVisible()
        ' For example, DataCount 1 with UeberschriftImmer False hides the header, while DataCount
        ' 2 always shows it.
        _headerIsVisible = ((_karteiBL.DataCount > 1) OrElse (_karteiBL.DlgInfo.UeberschriftImmer))
        Me.Visible = _headerIsVisible
    End Sub

    Private Sub CmbHeaderRowSelected(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) Handles cmbHeader.RowSelected
        ' The first selection comes from FirstRowInBand during Initialize and is only recorded, so
        ' opening the control fetches nothing.
        Static firstSelectionDone As Boolean
        Try
            If (cmbHeader.Tag Is Nothing) Then
                If firstSelectionDone Then
                    ' Fetching only when the list index differs from DataPosition prevents a
                    ' second fetch when DataPositionChanged selected the row itself.
                    If (cmbHeader.ActiveRow.ListIndex <> _karteiBL.DataPosition) Then
                        _karteiBL.FetchRecord(cmbHeader.ActiveRow.ListIndex)
                    End If
                Else
                    firstSelectionDone = True
                End If
            End If
        Catch ex As Exception
            Globals.Info.Message.Show(ex)
        Finally
            cmbHeader.PerformAction(Infragistics.Win.UltraWinGrid.UltraComboAction.CloseDropdown)
        End Try
    End Sub

    Private Sub DataPositionChanged(ByVal currentDataPosition As Integer) Handles _karteiBL.DataPositionChanged
        Try
            Dim tRow As Infragistics.Win.UltraWinGrid.UltraGridRow
            ' Combo list indexes match the business object's data positions one to one.
            tRow = cmbHeader.Rows.GetRowWithListIndex(currentDataPosition)
            cmbHeader.SelectedRow = tRow
        Catch ex As Exception
            Globals.Info.Message.Show(ex)
        End Try
    End Sub

    Private Class HeaderLoaderData
        Public Property Dt As DataTable
        Public Property TitleCol As String
        Public Property LfdNrColumnName As String
    End Class

    Private Sub BgwHeaderLoaderDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwHeaderLoader.DoWork
        Try
            Dim HeaderLoaderDaten As New HeaderLoaderData() With {.Dt = Nothing, .TitleCol = Nothing, .LfdNrColumnName = Nothing}
            With HeaderLoaderDaten
                .Dt = _karteiBL.GetHeaderValues(.TitleCol, .LfdNrColumnName)
            End With
            e.Result = HeaderLoaderDaten
        Catch ex As Exception
            ' Errors are swallowed once cancellation was requested; otherwise they reach
            ' RunWorkerCompleted, where reading e.Result rethrows them into its Catch.
            If Not (bgwHeaderLoader.CancellationPending) Then
                Throw
            End If
        Finally
            If (bgwHeaderLoader.CancellationPending) Then
                e.Cancel = True
            End If
        End Try
    End Sub

    Private Sub BgwHeaderLoaderRunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwHeaderLoader.RunWorkerCompleted
        Try
            If (Not e.Cancelled) Then
                If (e.Result IsNot Nothing) Then
                    Dim HeaderLoaderDaten As HeaderLoaderData = CType(e.Result, HeaderLoaderData)

                    ' The active list index is saved because InitHeaderData jumps back to the
                    ' first row.
                    Dim activeRowIndex As Integer = cmbHeader.ActiveRow.ListIndex

                    cmbHeader.Tag = True
                    InitHeaderData(HeaderLoaderDaten)

                    cmbHeader.ActiveRow = cmbHeader.Rows.GetRowWithListIndex(activeRowIndex)
                End If
            End If
        Catch ex As Exception
            If (Not e.Cancelled) Then
                Globals.Info.Message.Show(ex)
            End If
        Finally
            ' Clearing the Tag in Finally lets later user selections fetch records again, even if
            ' the rebind failed.
            cmbHeader.Tag = Nothing
        End Try
    End Sub

    Private Sub InitHeaderData(ByVal hd As HeaderLoaderData)
        ' Clearing DataSource before assigning the new table forces a full rebind of the bands and
        ' columns.
        cmbHeader.DataSource = Nothing
        cmbHeader.DataSource = hd.Dt
        cmbHeader.DropDownWidth = -1

        cmbHeader.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList

        cmbHeader.DisplayMember = hd.TitleCol

        Dim pLayout As Infragistics.Win.UltraWinGrid.UltraGridLayout = cmbHeader.DisplayLayout

        cmbHeader.DisplayLayout.Appearance.BackColor = SystemColors.ControlLightLight

        pLayout.Bands(0).ColHeadersVisible = True
        pLayout.Bands(0).Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
        pLayout.Bands(0).Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None

        ' The key column is hidden, the running-number column moves to the front with width 25,
        ' and the title column is hidden in the list but still shown as DisplayMember.
        pLayout.Bands(0).Columns(_karteiBL.DataGis.KeyColName).Hidden = True
        If hd.LfdNrColumnName IsNot Nothing Then
            pLayout.Bands(0).Columns(hd.LfdNrColumnName).Header.VisiblePosition = 0
            pLayout.Bands(0).Columns(hd.LfdNrColumnName).Width = 25
        End If
        pLayout.Bands(0).Columns(hd.TitleCol).Hidden = True

        pLayout = Nothing

        cmbHeader.PerformAction(Infragistics.Win.UltraWinGrid.UltraComboAction.FirstRowInBand)
    End Sub

#End Region

End Class
End Namespace
