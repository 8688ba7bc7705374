' A read-only label sized and styled from its GcfControlInfo. The constructor builds it, applies
' the general developer font and sets the height, and it wraps any failure in a DeveloperException
' that carries the control info. InitializeData then shows either fixed text or a business-object
' value formatted by the control's input mask, and after that sizes the width.
Namespace Win.Controls
Partial Friend Class Label
    Implements IDeveloperDataControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal ctlInfo As Project.ManagementData.Config.GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try

            Me.InitializeComponent()

            Me.InitializeControl()

        Catch ex As Exception
            Throw New Fehler.DeveloperException(CtlInfo, ex)
        End Try
    End Sub

    Private Sub InitializeControl()
        Me.TabStop = False
        ' A configured width of zero hides the inner label, but the control keeps its height.
        If Me.CtlInfo.Breite = 0 Then Me.Lbl1.Visible = False
        With Me.GetDevFontStyle(Project.ManagementData.Config.GcfStyleInfo.DeveloperFontStyleType.Allgemein)
            Me.Lbl1.Font = .Font
            Me.Lbl1.ForeColor = .ForeColor
        End With

        ' für Labels, Checkboxen, Radiobuttons, etc. identisch
        Lbl1.Height = ZeilenAbstand * Me.CtlInfo.Hoehe
        ' The height is the row spacing times the configured rows; for example, Hoehe 2 gives
        ' twice ZeilenAbstand.
        Me.Height = ZeilenAbstand * Me.CtlInfo.Hoehe
    End Sub

    Private Sub InitializeLabelWidth()
        'Breite einstellen um Beschriftung von Feld zu zentrieren (falls Höhe nur 1 Zeile)
        If Lbl1.Text <> "" AndAlso Me.CtlInfo.Hoehe = 1 Then
            ' A separate label with the same text, font and height is used only to measure
            ' PreferredWidth.
            Dim Lbl As New System.Windows.Forms.Label With {.Text = Lbl1.Text, .Font = Lbl1.Font, .ForeColor = Lbl1.ForeColor, .Height = Lbl1.Height}
            Lbl1.Width = Lbl.PreferredWidth
        Else
            ' For example, Breite 10 gives ten times SpaltenAbstand.
            Lbl1.Width = SpaltenAbstand * Me.CtlInfo.Breite
        End If
        Me.Width = Lbl1.Width
    End Sub

#Region "Implementation von IDeveloperDataControl"

    Public Sub InitializeData() Implements IDeveloperDataControl.InitializeData

        ' Only when both Funktion and DbSpalte are empty does the label show the static Text1.
        If Me.CtlInfo.Funktion = "" AndAlso Me.CtlInfo.DbSpalte = "" Then
            ' Label nur als Text
            Me.Lbl1.Text = Me.CtlInfo.Text1
        Else
            ' Label stammt aus einer Spalte einer BLTabelle
            Dim InputMask As KarteiBL.ControlInputMask = Me.BL.GetInputMask(Me.CtlInfo)

            Dim sValue As String = CStr(Me.BL.GetDataValue(Me.CtlInfo))
            ' A temporary masked editor applies the input mask to the raw value; its Value is read
            ' back as the display text, and the editor is then disposed.
            Dim ddm = New Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit With {.InputMask = InputMask.InputMask, .Value = sValue}
            Me.Lbl1.Text = CStr(ddm.Value)
            ddm.Dispose()
        End If

        ' The width is set last because single-line sizing depends on the text just assigned.
        InitializeLabelWidth()
    End Sub

    Public Sub ResetData() Implements IDeveloperDataControl.ResetData
        ' nix zu tun
    End Sub

#End Region 'Implementation von IDeveloperDataControl

End Class
End Namespace
