' Shows a framed group box with the control's caption, sized from the row and column grid spacing.
' Child controls are placed inside the inner Gb1 through GetControls, and each child is moved down
' by two thirds of a row as it is added.
Imports CynoDor.Fehler
Imports Infragistics.Win.Misc
Imports System.Windows.Forms

Namespace Controls
Partial Friend Class GroupBox
    Inherits BaseControl
    Implements IDeveloperContainerControl

    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen
    End Sub

    ''' <summary>
    ''' Setup failures are rethrown as a DeveloperException for this control.
    ''' </summary>
    Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.new(ctlInfo, karteiBL)
        Try
            InitializeComponent()
            InitializeControl()
        Catch ex As Exception
            Throw New DeveloperException(Me.CtlInfo, ex)
        End Try
    End Sub

    Private Sub InitializeControl()
        Dim devFontSt As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.GEBU)
        Gb1.ViewStyle = GetGroupBoxStyle()
        TabStop = True
        Gb1.Text = CtlInfo.Text1
        ' The font style is used as the header appearance only for the HINT and GEBU style types.
        If devFontSt.Typ = GcfStyleInfo.DeveloperFontStyleType.HINT OrElse
           devFontSt.Typ = GcfStyleInfo.DeveloperFontStyleType.GEBU Then
            Gb1.HeaderAppearance = devFontSt.ToAppearance
        End If
        InitSize()
    End Sub

    Private Sub InitSize()
        ' The height is the number of rows times the row spacing, minus a third of a row. For
        ' example, spacing 21 and Hoehe 3 give 63 - 7 = 56.
        Height = CType((ZeilenAbstand * CtlInfo.Hoehe), Short) - (ZeilenAbstand / 3)
        Width = CType((SpaltenAbstand * CtlInfo.Breite), Short)
    End Sub
    Friend Function GetControls() As Control.ControlCollection
        Return Gb1.Controls
    End Function

    ''' <summary>
    ''' Explicit interface member that forwards to GetControls.
    ''' </summary>
    Private Function IDeveloperContainerControl_GetControls() As System.Windows.Forms.Control.ControlCollection Implements IDeveloperContainerControl.GetControls
        Return GetControls()
    End Function

    Private Sub Gb1ControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Gb1.ControlAdded

        With e.Control
            ' Moves each new child down by two thirds of a row spacing so it clears the group
            ' header; 21 gives 14. Only controls being added are moved, not controls moved later.
            .Top += 2 * ZeilenAbstand / 3
        End With
    End Sub
End Class
End Namespace
