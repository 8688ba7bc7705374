' A labeled box that hosts a grid, and the box type picks which grid class is built. The main
' constructor takes the key column name from the Kartei data, builds the grid, and sets its edit,
' auto-add and read-only layout from the control's function items. It then reads the double-click
' setting. The AllowNew, AllowEdit and AllowDelete properties pass straight through to the grid,
' so InitGrid must run before InitCtlLayout reads them. SetBoxHeaderWithNameAndCount writes a
' "name (count)" caption to the label, or to the parent tab page when the box fills its tab.
Imports System.Math
Imports CynoDor.Contracts
Imports CynoDor.Win.Controls
Imports CynoDor.Contracts.Developer

Namespace Win.Controls
Partial Friend Class BaseBox
    Inherits BaseLabeled

    Private Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Sets only the designer components and the hidden column name; InitGrid, InitCtlLayout and
    ''' the double-click setting do not run on this path.
    ''' </summary>
    Public Sub New(ByVal gisKeyColName As String)
        InitializeComponent()
        _HiddenColName = gisKeyColName
    End Sub

    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL, ByVal grdTyp As BoxTyp)
        MyBase.New(ctlInfo, karteiBL)

        InitializeComponent()

        ' This must be set before InitGrid, which copies HiddenColName into the new grid.
        _HiddenColName = karteiBL.DataGIS.KeyColName
        InitGrid(grdTyp)
        InitCtlLayout()

        'grid not docked but filled, default behavior of BaseControl (through InitializeComponent)
        grid.InitDockStyle(Dock = DockStyle.Fill)

        ' The match is exact and case-sensitive, so only the literal "None" turns double-click
        ' off; an empty or other value gives DoubleClick.
        Dim dblClickActionStr As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.vdlClick)
        Select Case dblClickActionStr
            Case "None"
                _DoubleClickAction = DoubleClickActionEnum.None
            Case Else
                _DoubleClickAction = DoubleClickActionEnum.DoubleClick
        End Select
    End Sub

    Private Sub InitGrid(ByVal grdTyp As BoxTyp)
        Select Case grdTyp
            Case BoxTyp.DocumentBox
                grid = New BaseDocumentGrid With {.HiddenColName = HiddenColName}

            Case BoxTyp.DialogBox
                grid = New BaseDialogGrid With {.HiddenColName = HiddenColName}
        End Select
    End Sub

#Region "Property"
    ReadOnly Property HiddenColName() As String
    Friend Property AllowNew() As Boolean
        Get
            Return grid.AllowNew
        End Get

        Set(ByVal Value As Boolean)
            grid.AllowNew = Value
        End Set
    End Property

    Friend Property AllowDelete() As Boolean
        Get
            Return grid.AllowDelete
        End Get

        Set(ByVal Value As Boolean)
            grid.AllowDelete = Value
        End Set
    End Property

    Friend Property AllowEdit() As Boolean
        Get
            Return grid.AllowEdit
        End Get

        Set(ByVal Value As Boolean)
            grid.AllowEdit = Value
        End Set
    End Property

    Protected ReadOnly Property DoubleClickAction() As DoubleClickActionEnum
#End Region

#Region "Enumeration"
    Friend Enum BoxTyp
        DialogBox
        DocumentBox
        MultiEditorBox
    End Enum

    Protected Enum DoubleClickActionEnum
        None
        DoubleClick
    End Enum
#End Region

#Region "Method"
    Private Sub InitCtlLayout()
        Dim ro, au, ad As Boolean

        ' The Readonly and Autoadd items are read only when at least one edit permission is on and
        ' Zugriff is False; otherwise ro and au stay False unless the base read-only check below
        ' sets them.
        If (AllowNew OrElse AllowEdit OrElse AllowDelete) AndAlso CtlInfo.Zugriff = False Then
            Dim readOnlyStr As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Readonly)
            If readOnlyStr <> "" Then
                ' Boolean.Parse accepts only "True" or "False" (any case); other text throws a
                ' FormatException, which is not caught here.
                ro = Boolean.Parse(readOnlyStr)
            End If

            Dim autoAddStr As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Autoadd)
            If autoAddStr <> "" Then
                au = Boolean.Parse(autoAddStr)
            End If
        End If

        ' This overrides the parsed values, so a read-only Kartei or control forces all three
        ' flags to True, whatever its function items say.
        If IsBaseReadonly() Then
            ro = True
            au = True
            ad = True
        End If

        ' ad is passed before au here, which is not their declaration order; ad is only ever True
        ' through the base read-only branch.
        grid.InitCtlLayout(ro, ad, au, True)
    End Sub

    ''' <summary>
    ''' Example: ("Kunden", 3) gives "Kunden (3)"; a Nothing or empty text gives "" whatever the
    ''' count is.
    ''' </summary>
    Private Function GetTextAndCount(ByVal inputText As String, ByVal count As Integer) As String
        If inputText Is Nothing OrElse inputText = "" Then
            Return ""
        End If

        Return String.Format("{0} ({1})", inputText, count)
    End Function

    ''' <summary>
    ''' CType turns number into an Integer, so non-numeric text throws, and the Catch shows the
    ''' error through the application message service.
    ''' </summary>
    Protected Sub SetBoxHeaderWithNameAndCount(ByVal number As String)
        Try
            Dim caption As String

            If Ctlinfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.laenge) = "Fill" Then
                'tab Fill: align box name and count with name of file tab
                Dim parentID As Long = Ctlinfo.ParentControlID

                ' For a Long, Nothing equals 0, so a parent ID of 0 skips the caption update
                ' entirely.
                If Not parentID = Nothing Then
                    Dim fillTabInfo As GcfControlInfo = KarteiBL.Gcf.GetControlInfo(parentID)
                    caption = GetTextAndCount(fillTabInfo.Text1, CType(number, Integer))
                    KarteiBL.AlterTabBoxPageTitle(fillTabInfo, caption)
                End If
            Else
                caption = GetTextAndCount(Ctlinfo.Text1, CType(number, Integer))
                Lbl1.Text = caption
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub
#End Region

End Class
End Namespace
