' Hosts child controls inside an inner group box whose caption and header style come from the
' control configuration. The outer size comes from grid units: row spacing times height and column
' spacing times width. Each control added to the inner box is shifted down by two thirds of a row.
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Fehler
Imports CynoDor.Extensions

Namespace Win.Controls

Friend Class GroupBox
    Implements IDeveloperContainerControl

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Public Sub New(ByVal ctrlInfo As GcfControlInfo, ByVal kartei As KarteiBL)
        MyBase.New(ctrlInfo, kartei)
        Try
            InitializeComponent()
            InitializeControl()
        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub

    Private Sub InitializeControl()
        Dim fontStyle As Project.ManagementData.Config.GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Static)
        Gb1.ViewStyle = GetGroupBoxStyle()
        Me.TabStop = True
        Gb1.Text = CtlInfo.Text1
        ' The header appearance is applied only for GroupBoxHeader or Static font style types;
        ' other types keep the group box default.
        If fontStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.GroupBoxHeader OrElse fontStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.Static Then
            Dim appearance As Infragistics.Win.AppearanceBase = fontStyle.ToAppearance
            Gb1.HeaderAppearance = appearance
        End If
        InitSize()
    End Sub

    Private Sub InitSize()
        ' For example, row spacing 24 and height 3 gives 72 - 8 = 64; the third of a row is
        ' subtracted from the height.
        Me.Height = (ZeilenAbstand * CtlInfo.Hoehe) - (ZeilenAbstand / 3)
        Me.Width = SpaltenAbstand * CtlInfo.Breite
    End Sub

    Friend Function GetControls() As System.Windows.Forms.Control.ControlCollection
        Return Gb1.Controls
    End Function
    ''' <summary>
    ''' Explicit interface implementation that returns the inner box's collection, so children added
    ''' through the interface land inside Gb1.
    ''' </summary>
    Private Function GetControls1() As System.Windows.Forms.Control.ControlCollection Implements IDeveloperContainerControl.GetControls
        Return GetControls()
    End Function

    Private Sub Gb1ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Gb1.ControlAdded
        ' With row spacing 24 each child moves down 16 pixels below the group's top edge.
        e.Control.Top += (2 * (ZeilenAbstand / 3))
    End Sub

End Class

End Namespace
