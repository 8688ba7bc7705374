' Hosts a tab control (Tbc1) inside a labeled designer control and exposes the tab control's child
' controls through IDeveloperContainerControl. The constructor that takes control info sets the
' tab style and reports any setup failure as a DeveloperException. Page titles are changed in
' response to KarteiBL events.
Imports CynoDor.Fehler

Namespace Controls
Partial Friend Class TabBox
    Inherits BaseLabeled
    Implements IDeveloperContainerControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            InitializeComponent()
            Me.InitializeControl()
        Catch exc As Exception
            Throw New DeveloperException(Me.CtlInfo, exc)
        End Try
    End Sub

    Private Sub InitializeControl()
        Me.Tbc1.ViewStyle = Me.GetTabBoxStyle()
        Me.Tbc1.ShowTabListButton = Infragistics.Win.DefaultableBoolean.False
    End Sub

    Friend Sub AlterPageTitle(tabBoxID As Long, tabBoxPageID As Long, text As String) Handles KarteiBL.AlterTabBoxPageTitleEvent
        ' Every TabBox receives every title event, so only the one whose control Id matches
        ' tabBoxID reacts.
        If Me.CtlInfo.Id = tabBoxID Then
            ' Tabs are keyed by page ID, so page 7 becomes the key "tab_7".
            Dim tab As String = "tab_" & tabBoxPageID.ToString

            Try
                Me.Tbc1.Tabs(tab).Text = text
            Catch exc As Exception
                ' If the lookup or assignment fails, the error is shown as a message rather than
                ' passed back to whoever raised the event.
                ApplicationInfoDev.GetInfo.Message.Show(exc)
            End Try
        End If
    End Sub

    Friend Function GetControls() As System.Windows.Forms.Control.ControlCollection
        Return Me.Tbc1.Controls
    End Function

    Private Function CynoDor_IDeveloperContainerControl_GetControls() As System.Windows.Forms.Control.ControlCollection Implements IDeveloperContainerControl.GetControls
        Return Me.GetControls()
    End Function

End Class
End Namespace
