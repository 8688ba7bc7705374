' Hosts configured controls on tab pages. TabBox styles its tab control, hides the tab list
' button, hands out the tab control's child controls as its contents, and renames a page when
' KarteiBL raises the page-title event for its Id. TabBoxPage keeps its configuration and hands
' out its own controls.
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared
Imports Infragistics.Win.UltraWinTabControl

Namespace Win.Controls

  Friend Class TabBox
    Implements IDeveloperContainerControl

    Public Sub New()
      InitializeComponent()
    End Sub

    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
      MyBase.New(ctlInfo, karteiBL)
      Try
        InitializeComponent()
        InitializeControl()
      Catch ex As Exception
        Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
      End Try
    End Sub

    Private Sub InitializeControl()
      Tbc1.ViewStyle = GetTabBoxStyle()
      Tbc1.ShowTabListButton = Infragistics.Win.DefaultableBoolean.False
    End Sub

    ''' <summary>
    ''' Every TabBox receives the event, but only the one whose Id matches acts; page keys are
    ''' "tab_" plus the page id, e.g. 7 gives "tab_7", and a missing key throws and is shown instead
    ''' of propagating.
    ''' </summary>
    Friend Sub AlterPageTitle(tabBoxId As Long, tabBoxPageId As Long, text As String) Handles KarteiBL.AlterTabBoxPageTitleEvent
      If CtlInfo.Id = tabBoxId Then
        Dim key = "tab_" & tabBoxPageId.ToString
        Try
          Tbc1.Tabs(key).Text = text

        Catch ex As Exception
          Info.Message.Show(ex)
        End Try
      End If
    End Sub

    Friend Function GetControls() As Control.ControlCollection Implements IDeveloperContainerControl.GetControls
      Return Tbc1.Controls
    End Function

  End Class

  Friend Class TabBoxPage
    Implements IDeveloperContainerControl

    Private _ctlInfo As GcfControlInfo

    Public Sub New()
      InitializeComponent()
    End Sub

    Public Sub New(ctlInfo As GcfControlInfo)
      _ctlInfo = ctlInfo
      InitializeComponent()
    End Sub

    Friend Function GetControls() As Control.ControlCollection Implements IDeveloperContainerControl.GetControls
      Return Me.Controls
    End Function
  End Class

End Namespace
