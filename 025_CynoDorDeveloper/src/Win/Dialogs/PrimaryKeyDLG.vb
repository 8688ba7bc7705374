Imports CynoDor.Contracts.Gis
Imports Infragistics.Win.UltraWinGrid

Namespace Win.Dialogs
    ''' <summary>
    ''' Shown when the primary key of the selected object occurs more than once in the dialog's table: lists the rows with
    ''' that key; OK goes on with the card, Cancel closes it.
    ''' </summary>
    Public Class PrimaryKeyDLG
        Inherits CynoDor.Win.Dialogs.BaseDLG

        Friend WithEvents Grid As UltraGrid
        Friend WithEvents LblInfo As System.Windows.Forms.Label
        Friend WithEvents BtnOk As System.Windows.Forms.Button
        Friend WithEvents BtnCancel As System.Windows.Forms.Button

        Public Sub New(dlgInfo As GcfDialogInfo, keyVal As String, gis As IGisMain)
            Text = "Primärschlüssel"
            Size = New Size(600, 360)
            LblInfo = New System.Windows.Forms.Label With {.Dock = DockStyle.Top, .Height = 40,
                .Text = $"Der Primärschlüssel {dlgInfo.Schluesselspalte}={keyVal} kommt in der Tabelle {dlgInfo.Tabelle} mehrfach vor."}
            Grid = New UltraGrid With {.Dock = DockStyle.Fill, .ReadOnly = True}
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
            BtnCancel = New System.Windows.Forms.Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel}
            BtnOk = New System.Windows.Forms.Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            buttons.Controls.AddRange({BtnCancel, BtnOk})
            Controls.Add(Grid)
            Controls.Add(LblInfo)
            Controls.Add(buttons)
            Grid.BringToFront()
            AcceptButton = BtnOk
            CancelButton = BtnCancel
            Dim dt = gis.GisData.Table(dlgInfo.Tabelle).GetDataTable()
            dt.DefaultView.RowFilter = $"Convert([{dlgInfo.Schluesselspalte}], 'System.String') = '{keyVal.Replace("'", "''")}'"
            Grid.DataSource = dt.DefaultView
        End Sub

    End Class
End Namespace
