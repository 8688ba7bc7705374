' Shows a drop-down header listing the records of a KarteiBL, and keeps the row selected in it in
' step with the current record in both directions. Initialize decides whether the header is
' visible. If it is, it binds a first batch of up to 100 rows and, when more exist, starts a
' background worker that loads the full set and rebinds it. Choosing a row calls FetchRecord, and
' the BL's DataPositionChanged event moves the selection back. While rebinding, cmbHeader.Tag is
' set so that the selection handler does not fetch records.
Imports System.ComponentModel
Imports CynoDor.ApplicationInfoDev

Namespace Controls
Friend Class KarteiHeader

    ''' <summary>
    ''' WithEvents wires DataPositionChanged; assigning Nothing later detaches that handler again.
    ''' </summary>
    Private WithEvents _karteiBL As KarteiBL

    Private _headerIsVisible As Boolean

#Region "Header anzeigen"

    ''' <summary>
    ''' Each colList entry's Alias becomes the caption of the column with its Name, so every Name
    ''' must exist in the first batch's table.
    ''' </summary>
    Friend Sub Initialize(ByVal bl As KarteiBL, ByVal colList As IEnumerable(Of GcfDialogInfo.Column))
        GetInfo.Debug.Write("BEGIN", "KarteiHeader Initialize")

        _karteiBL = bl

        ' --> Headereinstellungen f. diese Karteikarte ermitteln
        InitHeaderVisible()

        If _headerIsVisible Then

            Dim HasMore As Boolean
            Dim ldr As New HeaderLoaderData
            With ldr
                .TitleCol = Nothing
                .LfdNrColumnName = Nothing
                ' The first batch is capped at 100 rows; HasMore, passed along, decides whether
                ' the background load starts.
                .Dt = _karteiBL.GetFirstHeaderValues(.TitleCol, .LfdNrColumnName, 100, HasMore)
                For Each col In colList
                    ' .Caption der Spalten an Alias aus Gcf anpassen
                    .Dt.Columns(col.Name).Caption = col.Alias
                Next
            End With
            InitHeaderData(ldr)

            ' asynchr. Laden des restlichen Headers
            If HasMore Then
                ' RunWorkerAsync throws if the worker is still busy from an earlier call.
                bgwHeaderLoader.RunWorkerAsync()
            End If
        Else
            ' Dropping the BL stops this hidden header from reacting to position changes.
            _karteiBL = Nothing
        End If

        GetInfo.Debug.Write("END", "KarteiHeader Initialize")
    End Sub

    Friend ReadOnly Property HeaderIsVisible() As Boolean
        Get
            Return _headerIsVisible
        End Get
    End Property

    Friend Sub CancelLoading()
        ' This only raises CancellationPending; DoWork checks it once GetHeaderValues returns or
        ' fails.
        bgwHeaderLoader.CancelAsync()
    End Sub

#End Region

#Region "Header anzeigen"

    Private Sub InitHeaderVisible()
        ' Example: with DataCount 1 and UeberschriftImmer False the header is hidden; with
        ' DataCount 2 it is shown.
        _headerIsVisible = (_karteiBL.DataCount > 1 OrElse _karteiBL.DlgInfo.UeberschriftImmer)
        Visible = _headerIsVisible
    End Sub

#End Region

#Region "EventHandler: CmbHeader"

    Private Sub CmbHeaderRowSelected(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) Handles cmbHeader.RowSelected
        ' Static keeps the flag across calls, so the first RowSelected after loading is swallowed
        ' and only later ones fetch a record.
        Static m_KarteiKartenRowSelected As Boolean
        Try
            If cmbHeader.Tag Is Nothing Then
                If m_KarteiKartenRowSelected Then
                    ' Skips refetching the record that is already current, e.g. when
                    ' DataPositionChanged set SelectedRow.
                    If cmbHeader.ActiveRow.ListIndex <> _karteiBL.DataPosition Then
                        _karteiBL.FetchRecord(cmbHeader.ActiveRow.ListIndex)
                    End If
                Else
                    ' erstmaliger Aufruf nach Neulauf
                    m_KarteiKartenRowSelected = True
                End If
            End If
        Catch ex As Exception
            GetInfo.Message.Show(ex)
        Finally
            ' The drop-down closes even when fetching fails.
            cmbHeader.PerformAction(Infragistics.Win.UltraWinGrid.UltraComboAction.CloseDropDown)
        End Try
    End Sub

    Private Sub DataPositionChanged(ByVal currentDataPosition As Integer) Handles _karteiBL.DataPositionChanged
        Try
            ' Record positions map to combo rows by ListIndex, so the header table's row order
            ' must match the BL's record order.
            Dim row = cmbHeader.Rows.GetRowWithListIndex(currentDataPosition)
            cmbHeader.SelectedRow = row
        Catch ex As Exception
            GetInfo.Message.Show(ex)
        End Try
    End Sub

#End Region

#Region "BackgroundWorker.HeaderLoader"

    ''' <summary>
    ''' Runs on the worker thread and loads all header values. Errors thrown while a cancel is
    ''' pending are swallowed.
    ''' </summary>
    Private Sub BgwHeaderLoaderDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwHeaderLoader.DoWork
        Try
            Dim ldr As New HeaderLoaderData
            With ldr
                .Dt = Nothing
                .TitleCol = Nothing
                .LfdNrColumnName = Nothing
                .Dt = _karteiBL.GetHeaderValues(.TitleCol, .LfdNrColumnName)
            End With
            e.Result = ldr
        Catch ex As Exception
            If bgwHeaderLoader.CancellationPending Then
                ' exceptions akzeptieren, falls CancelPending ist,
                ' weil DataReader währenddessen geschlossen wird
            Else
                ' Rethrown errors surface in RunWorkerCompleted, where reading e.Result raises
                ' them again and its Catch shows them.
                Throw
            End If
        Finally
            If bgwHeaderLoader.CancellationPending Then
                ' Marks the run as cancelled so the completion handler does not read Result.
                e.Cancel = True
            End If
        End Try
    End Sub

    Private Sub BgwHeaderLoaderRunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwHeaderLoader.RunWorkerCompleted
        Try
            ' Cancelled is tested first because reading Result after a cancelled run throws.
            If Not e.Cancelled AndAlso e.Result IsNot Nothing Then
                Dim ldr = DirectCast(e.Result, HeaderLoaderData)

                ' Rebinding moves to the first row, so the current position is saved and restored
                ' afterwards.
                Dim pos = cmbHeader.ActiveRow.ListIndex

                cmbHeader.Tag = True ' der Wert soll bei der Bindung nicht geändert werden
                InitHeaderData(ldr)

                ' ActiveRow wieder auf aktuellen Wert setzen
                cmbHeader.ActiveRow = cmbHeader.Rows.GetRowWithListIndex(pos)
            End If
        Catch ex As Exception
            If Not e.Cancelled Then
                GetInfo.Message.Show(ex)
            End If
        Finally
            ' Clearing Tag in Finally lets user selections fetch records again, even if rebinding
            ' failed.
            cmbHeader.Tag = Nothing
        End Try
    End Sub

#End Region

#Region "DataBinding"

    ''' <summary>
    ''' Used for both the first batch and the full load. It hides the key and title columns, but the
    ''' title column still drives the displayed text as DisplayMember.
    ''' </summary>
    Private Sub InitHeaderData(ByVal hd As HeaderLoaderData)
        '--> Headerkombo füllen
        cmbHeader.DataSource = Nothing
        cmbHeader.DataSource = hd.Dt
        cmbHeader.DropDownWidth = -1
        ' -------------------------------------------------
        ' Style = ComboStyle.DropDownList das originale Verhalten
        '  waechst die Combo mit der Anzahl Einträge
        ' -------------------------------------------------
        ' Style = ComboStyle.DropDown heist das neue Verhalten
        '  Eingegebene Werte werden in die LovList übernommen
        '  waächst im Moment noch nicht
        '---------------------------
        cmbHeader.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        cmbHeader.DisplayMember = hd.TitleCol
        With cmbHeader.DisplayLayout
            cmbHeader.DisplayLayout.Appearance.BackColor = SystemColors.ControlLightLight
            .Bands(0).ColHeadersVisible = True
            .Bands(0).Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
            .Bands(0).Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None

            .Bands(0).Columns(_karteiBL.DataGIS.KeyColName).Hidden = True
            If hd.LfdNrColumnName IsNot Nothing Then
                ' The column named by LfdNrColumnName, when there is one, is moved to the front at
                ' a fixed width of 25.
                .Bands(0).Columns(hd.LfdNrColumnName).Header.VisiblePosition = 0
                .Bands(0).Columns(hd.LfdNrColumnName).Width = 25
            End If
            .Bands(0).Columns(hd.TitleCol).Hidden = True
        End With

        cmbHeader.PerformAction(Infragistics.Win.UltraWinGrid.UltraComboAction.FirstRow)
    End Sub

    ''' <summary>
    ''' Carries the table and its column names from a loader to InitHeaderData, across threads
    ''' through e.Result.
    ''' </summary>
    Private Class HeaderLoaderData
        Public Property Dt As DataTable
        Public Property TitleCol As String
        Public Property LfdNrColumnName As String
    End Class

#End Region

End Class
End Namespace
