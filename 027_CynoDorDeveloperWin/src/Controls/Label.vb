' Shows a single read-only label for a GcfControlInfo. Its text is either fixed or a BL value
' formatted through an UltraMaskedEdit with the control's input mask. Height is set at
' construction from ZeilenAbstand times Hoehe, and width only once data arrives, because it
' depends on the text.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace Controls
Friend Class Label
    Inherits BaseControl

    Implements IDeveloperDataControl


#Region "Init"

    ''' <summary>
    ''' Parameterless form skips InitializeControl, so no CtlInfo is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            InitializeComponent()
            InitializeControl()
        Catch ex As Exception
            ' Construction errors are wrapped together with the control's info.
            Throw New Fehler.DeveloperException(CtlInfo, ex)
        End Try
    End Sub

    Private Sub InitializeControl()
        Me.TabStop = False

        ' A Breite of 0 hides the inner label, though its height is still set.
        If CtlInfo.Breite = 0 Then
            Lbl1.Visible = False
        End If
        Dim style = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Ebene1Label)
        Lbl1.Font = style.Font
        Lbl1.ForeColor = style.ForeColor

        ' prepare labelsize
        Lbl1.Height = ZeilenAbstand * CtlInfo.Hoehe
        ' set new Controlsize
        Me.Height = ZeilenAbstand * CtlInfo.Hoehe
    End Sub

    Private Sub InitializeLabelWidth()
        ' Single-line non-empty text is measured through the PreferredWidth of a throwaway label
        ' with the same font; anything else takes grid width.
        If Lbl1.Text <> "" AndAlso CtlInfo.Hoehe = 1 Then
            ' ==============================
            ' calculate width of label in pixel
            ' ==============================
            Dim test As New System.Windows.Forms.Label
            test.Text = Lbl1.Text
            test.Font = Lbl1.Font
            test.ForeColor = Lbl1.ForeColor
            test.Height = Lbl1.Height
            Lbl1.Width = test.PreferredWidth
        Else
            ' Example: Breite 3 gives a width of 3 times SpaltenAbstand.
            Lbl1.Width = SpaltenAbstand * CtlInfo.Breite
        End If

        Me.Width = Lbl1.Width
    End Sub

#End Region

#Region "DataTransfer"

    Public Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        ' With neither a function nor a DB column, Text1 is shown as is.
        If CtlInfo.Funktion = "" AndAlso CtlInfo.DbSpalte = "" Then
            Lbl1.Text = CtlInfo.Text1
        Else
            Dim inputMask = BL.GetInputMask(CtlInfo)
            Dim value As String = CStr(BL.GetDataValue(CtlInfo))

            ' anhand der Masken wird formatiert.
            Dim rme As New UltraMaskedEdit
            ' The masked edit serves only to format the value and is disposed straight after.
            rme.InputMask = inputMask.InputMask
            rme.Value = value
            Lbl1.Text = CType(rme.Value, String)
            rme.Dispose()
        End If

        ' Width is computed here because it depends on the text just set.
        InitializeLabelWidth()
    End Sub

    Public Sub ResetData() Implements IDeveloperDataControl.ResetData
        ' keine Daten
    End Sub

#End Region

End Class
End Namespace
