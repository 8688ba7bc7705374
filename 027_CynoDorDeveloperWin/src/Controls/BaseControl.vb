' A base user control that places and sizes itself on a grid of column and row spacing. The
' spacing comes from the Kartei dialog info, scaled by the screen DPI. It keeps the control info
' and the KarteiBL, and listens to KarteiBL events that carry a control ID; each handler acts only
' when that ID matches this control. Style strings from the control info are mapped to
' Infragistics tab, group box and display styles, and any unknown name falls back to Default.
Imports CynoDor.Win.Controls
Imports System.Drawing
Imports CynoDor.Shared
Imports CynoDor.Contracts.Developer

Namespace Win.Controls
''' <summary>
''' BaseControl
''' </summary>
''' <remarks></remarks>
Partial Friend Class BaseControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' This pixel margin is added to both Left and Top in InitializeControl.
    ''' </summary>
    Private Const BorderPixel As Integer = 6

    'Steuerelement-Informationen
    Private _ctlInfo As GcfControlInfo

    ''' <summary>
    ''' WithEvents is needed for the Handles clauses below, and assigning it in the constructor
    ''' attaches those handlers.
    ''' </summary>
    Friend WithEvents KarteiBL As KarteiBL

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Raised by SetControlReadOnlyEvent with the flag exactly as received.
    ''' </summary>
    Friend Event SetReadOnly(ByVal value As Boolean)

    ''' <summary>
    ''' _ctlInfo and KarteiBL must be assigned before InitializeControl, because position and
    ''' spacing read both.
    ''' </summary>
    Protected Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        InitializeComponent()

        ' Zeichnung optimieren
        ' clears the background and draws the results from the OnPaint event directly onto the visible display area in one steo
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.ResizeRedraw Or _
                    ControlStyles.OptimizedDoubleBuffer Or _
                    ControlStyles.UserPaint, True)
        'ControlStyles.OptimizedDoubleBuffer muss für JEDES UserControl gesetzt werden

        'Transparenter Hintergrund für alle Userkontrollen
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        ' Controls nach control Size und Position verändern
        _ctlInfo = ctlInfo

        Me.KarteiBL = karteiBL

        InitializeControl()
    End Sub
#Region "Property"
    ''' <summary>
    ''' The DPI is read from a new Graphics on each access, for example 144 DPI / 96 = 1.5.
    ''' </summary>
    Protected ReadOnly Property DpiScaleFaktor() As Double
        Get
            'https://msdn.microsoft.com/en-us/library/system.windows.forms.control.aspx
            'virtual feature
            Using gr As Graphics = CreateGraphics()
            'Ratio of the current DPI setting compared to the default DPI on your system, on which the application set.
            'You can compare DeviceDpi with Graphics.DpiX.
            'As DeviceDpi is a read-only value, it will change only if you change DPI setting and log off and log on
            'or restart the computer. 96 DPI is default DPI setting.
            Return gr.DpiX / 96
            End Using
        End Get
    End Property

    Friend ReadOnly Property CtlInfo() As GcfControlInfo
        Get
            Return _ctlInfo
        End Get
    End Property

    ''' <summary>
    ''' This value is cached after the first read; because a Short equal to Nothing is 0, a result
    ''' of 0 is computed again on every call.
    ''' </summary>
    Private _spaltenAbstand As Short
    Friend ReadOnly Property SpaltenAbstand() As Short

        Get
            If _spaltenAbstand = Nothing Then
                ' Example: a dialog spacing of 20 at a factor of 1.5 gives 30; CShort rounds
                ' halves to the nearest even number.
                _spaltenAbstand = CShort(KarteiBL.DlgInfo.SpaltenAbstand * DpiScaleFaktor)
            End If
            Return _spaltenAbstand
        End Get
    End Property

    Private _zeilenAbstand As Short
    Friend ReadOnly Property ZeilenAbstand() As Short

        Get
            If _zeilenAbstand = Nothing Then
                _zeilenAbstand = CShort(KarteiBL.DlgInfo.ZeilenAbstand * DpiScaleFaktor)
            End If
            Return _zeilenAbstand
        End Get
    End Property

    Friend ReadOnly Property BL() As KarteiBL
        Get
            Return Me.KarteiBL
        End Get
    End Property

    Public ReadOnly Property ToolTip() As String
        Get
            Return CtlInfo.ToolTip
        End Get
    End Property
#End Region

#Region "Method"
    ''' <summary>
    ''' Columns and rows start at 1: Spalte 3 with spacing 30 gives 3*30-30+6 = 66 pixels.
    ''' </summary>
    Private Sub InitializeControl()
        ' Position des Steuerelements
        Left = CType(_ctlInfo.Spalte * SpaltenAbstand - SpaltenAbstand, Short) + BorderPixel
        Top = CType(_ctlInfo.Zeile * ZeilenAbstand - ZeilenAbstand, Short) + BorderPixel
        ' DockStyle.Fill makes the parent set the size, so the Width and Height below have no
        ' effect while docked.
        If CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.laenge) = "Fill" Then
            'Längenfüllung fixieren
            Me.Dock = DockStyle.Fill
        End If

        ' Größe des Steuerelements
        Width = CType(SpaltenAbstand * CtlInfo.Breite, Short)
        Height = CType(ZeilenAbstand * CtlInfo.Hoehe, Short)
    End Sub

    Friend Function GetDevFontStyle(ByVal type As GcfStyleInfo.DeveloperFontStyleType) As GcfStyleInfo.DeveloperFontStyle
        Return KarteiBL.GetFontStyle(CtlInfo, type)
    End Function

    Friend Function GetTabBoxStyle() As Infragistics.Win.UltraWinTabControl.ViewStyle
        ' The names are compared exactly and case-sensitively, so "office2007" gives Default.
        If CtlInfo.Style <> "" Then
            Select Case CtlInfo.Style
                Case "Office2007" : Return Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
                Case "Office2003" : Return Infragistics.Win.UltraWinTabControl.ViewStyle.Office2003
                Case "VS2005" : Return Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005
                Case Else : Return Infragistics.Win.UltraWinTabControl.ViewStyle.Default
            End Select
        Else
            Return Infragistics.Win.UltraWinTabControl.ViewStyle.Default
        End If
    End Function

    Friend Function GetGroupBoxStyle() As Infragistics.Win.Misc.GroupBoxViewStyle
        If CtlInfo.Style <> "" Then
            Select Case CtlInfo.Style
                Case "Office2007" : Return Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
                Case "Office2003" : Return Infragistics.Win.Misc.GroupBoxViewStyle.Office2003
                Case "Office2000" : Return Infragistics.Win.Misc.GroupBoxViewStyle.Office2000
                Case "XP" : Return Infragistics.Win.Misc.GroupBoxViewStyle.XP
                Case "VS2005" : Return Infragistics.Win.Misc.GroupBoxViewStyle.VisualStudio2005
                Case Else : Return Infragistics.Win.Misc.GroupBoxViewStyle.Default
            End Select
        Else
            Return Infragistics.Win.Misc.GroupBoxViewStyle.Default
        End If
    End Function

    Friend Function GetDisplayStyle() As Infragistics.Win.EmbeddableElementDisplayStyle
        If CtlInfo.Style <> "" Then
            Select Case CtlInfo.Style
                Case "Office2007" : Return Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
                Case "Office2003" : Return Infragistics.Win.EmbeddableElementDisplayStyle.Office2003
                Case "Office2000" : Return Infragistics.Win.EmbeddableElementDisplayStyle.Office2000
                Case "WindowsVista" : Return Infragistics.Win.EmbeddableElementDisplayStyle.WindowsVista
                Case "XP" : Return Infragistics.Win.EmbeddableElementDisplayStyle.XP
                Case "VS2005" : Return Infragistics.Win.EmbeddableElementDisplayStyle.VisualStudio2005
                Case Else : Return Infragistics.Win.EmbeddableElementDisplayStyle.Default
            End Select
        Else
            Return Infragistics.Win.EmbeddableElementDisplayStyle.Default
        End If
    End Function

    Friend Function IsBaseReadonly() As Boolean
        ' A control counts as read-only when the whole Kartei is read-only or its own Zugriff flag
        ' is set.
        Return (KarteiBL.IsReadOnly OrElse CtlInfo.Zugriff)
    End Function

    Friend Function GetBgColor(ByVal isReadOnly As Boolean) As Color
        If isReadOnly Then
            Return System.Drawing.SystemColors.ControlLight
        Else
            Return System.Drawing.SystemColors.ControlLightLight
        End If
    End Function
#End Region

#Region "Eventhandling"
    ''' <summary>
    ''' Every control receives this broadcast, and the ID check limits the change to the one control
    ''' it names.
    ''' </summary>
    Private Sub SetControlVisibleEvent(ByVal ctlId As Long, ByVal visible As Boolean) _
        Handles KarteiBL.SetControlVisibleEvent

        If CtlInfo.Id = ctlId Then
            Me.Visible = visible
        End If
    End Sub

    Private Sub SetControlFocusEvent(ByVal ctlId As Long) _
        Handles KarteiBL.SetControlFocusEvent

        If CtlInfo.Id = ctlId Then
            SetControlFocus(Me)
        End If
    End Sub

    ''' <summary>
    ''' Focus returns False when a child can't take focus, and only then does the search go down
    ''' into that child's own children.
    ''' </summary>
    Private Sub SetControlFocus(ByVal parentCtl As Control)
        For Each currentCtl As Control In parentCtl.Controls
            If Not currentCtl.Focus Then
                SetControlFocus(currentCtl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The value named enabled is passed on unchanged as the SetReadOnly argument.
    ''' </summary>
    Private Sub SetControlReadOnlyEvent(ByVal ctlId As Long,
                                        ByVal enabled As Boolean) _
        Handles KarteiBL.SetControlReadOnlyEvent

        If CtlInfo.Id = ctlId Then
            RaiseEvent SetReadOnly(enabled)
        End If

    End Sub
#End Region

End Class
End Namespace
