Imports Infragistics.Win.UltraWinGrid

Namespace Win.Dialogs
    ''' <summary>
    ''' Shows the records a link box links to the current record (its link table as the card reads it).
    ''' </summary>
    Friend Class LinkBoxDLG
        Inherits CynoDor.Win.Dialogs.BaseDLG

        Private ReadOnly _karteiBL As KarteiBL
        Private ReadOnly _ctlInfo As GcfControlInfo
        Friend WithEvents Grid As UltraGrid

        Friend Sub New(karteiBL As KarteiBL, ctlInfo As GcfControlInfo)
            _karteiBL = karteiBL
            _ctlInfo = ctlInfo
            Grid = New UltraGrid With {.Dock = DockStyle.Fill, .ReadOnly = True}
            Controls.Add(Grid)
            Grid.BringToFront()
            Text = ctlInfo.Text1
            Size = New Size(600, 400)
            Dim keyColName As String = Nothing
            Grid.DataSource = _karteiBL.GetLinkBoxDataTable(ctlInfo, keyColName)
            If keyColName IsNot Nothing AndAlso Grid.Columns.Contains(keyColName) Then
                Grid.DisplayLayout.Bands(0).Columns(keyColName).Hidden = True
            End If
        End Sub

    End Class
End Namespace
