' A tab page that serves as a designer container: it keeps the control info it was built from and
' hands its child controls to callers through IDeveloperContainerControl.
Namespace Win.Controls
Partial Friend Class TabBoxPage
    Inherits Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Implements IDeveloperContainerControl

    Private _ctlInfo As GcfControlInfo

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The parameterless base constructor runs implicitly before the control info is stored.
    ''' </summary>
    Public Sub New(ctlInfo As GcfControlInfo)
        _ctlInfo = ctlInfo
        InitializeComponent()
    End Sub

    Friend Function GetControls() As System.Windows.Forms.Control.ControlCollection
        Return MyBase.Controls
    End Function

    Private Function CynoDor_IDeveloperContainerControl_GetControls() As System.Windows.Forms.Control.ControlCollection Implements IDeveloperContainerControl.GetControls
        Return Me.GetControls()
    End Function

End Class
End Namespace
