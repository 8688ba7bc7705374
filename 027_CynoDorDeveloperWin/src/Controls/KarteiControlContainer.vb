' Builds a form surface at run time from control descriptions supplied by a KarteiBL instance.
' Initialize disposes the old children and creates one control per description, nesting group and
' tab contents recursively. It then brings buttons to the front, resets and loads data, and
' notifies the business object. Each control added directly to the container widens OptimalSize
' and gets a tooltip. After Initialize has run, every DataPositionChanged event from the business
' object reloads the data.
Imports CynoDor.ApplicationInfoDev
Imports CynoDor.ApplicationInfoDev.GetInfo
Imports Infragistics.Win.UltraWinGrid

Namespace Controls
Friend Class KarteiControlContainer

    ''' <summary>
    ''' Declared WithEvents, so DataPositionChanged is handled only after Initialize assigns this
    ''' field; before that, every method that reads it fails on Nothing.
    ''' </summary>
    Private WithEvents _karteiBL As KarteiBL

    ''' <summary>
    ''' Size that covers all top-level controls and any label measured after its data loads. It only
    ''' ever grows, and Initialize resets it to 10 by 10.
    ''' </summary>
    Private _optimalSize As Size

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Can be called repeatedly; each call rebuilds the whole control tree from the current dialog
    ''' descriptions.
    ''' </summary>
    Friend Sub Initialize(bl As KarteiBL)
        GetInfo.Debug.Write("BEGIN", "KarteiControlContainer Initialize")

        _karteiBL = bl

        ' Reset before the rebuild because the ControlAdded handler only enlarges this value and
        ' never shrinks it.
        _optimalSize = New Size(10, 10)
        ' The children are copied out before Clear so they can still be disposed once the
        ' collection no longer holds them. With no children, Count - 1 is -1 and the array is
        ' empty.
        Dim oldControls(Me.Controls.Count - 1) As Control
        Me.Controls.CopyTo(oldControls, 0)
        Me.Controls.Clear()
        For Each oldCtl As Control In oldControls
            oldCtl.Dispose()
        Next oldCtl
        ' Parent id 0 selects the top-level descriptions; deeper levels are built by recursion.
        InitializeControls(CType(Me, Control), 0)
        ' Runs after the whole tree exists so that buttons created early are also raised above
        ' later siblings.
        InitializeControlsZorder(Me.Controls)
        ' Data is reset first so InitData starts from cleared values instead of those left over
        ' from a previous build.
        ResetData(Me.Controls)
        InitData(Me.Controls)
        ' The business object is told that data was refreshed before it is told that the dialog
        ' opened.
        _karteiBL.DialogDataRefreshed()
        _karteiBL.DialogOpened()

        GetInfo.Debug.Write("END", "KarteiControlContainer Initialize")
    End Sub

    ''' <summary>
    ''' Size is a value type, so callers receive a copy and cannot change the stored size.
    ''' </summary>
    Friend ReadOnly Property OptimalSize As Size
        Get
            Return _optimalSize
        End Get
    End Property

    ''' <summary>
    ''' Exceptions are shown to the user here instead of propagating back to the code that raised
    ''' the event.
    ''' </summary>
    Private Sub DataPositionChanged(currentDataPosition As Integer) Handles _karteiBL.DataPositionChanged
        Try
            InitData(Me.Controls)
            _karteiBL.DialogDataRefreshed()
        Catch ex As Exception
            GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches descriptions for the given parent and appends one control per description to
    ''' ctlToAdd. A Nothing result adds nothing.
    ''' </summary>
    Private Sub InitializeControls(ByRef ctlToAdd As Control, parentControlId As Long)
        GetInfo.Debug.Write("BEGIN", "KarteiControlContainer InitializeControls")
        Dim objCtls = _karteiBL.Gcf.GetControlInfos(_karteiBL.DlgInfo.ID, parentControlId)
        If objCtls.IsNotNull Then
            For Each objCtl In objCtls
                Select Case objCtl.Typ
                    Case "Label"
                        Dim ctl As New Label(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "EditBox"
                        Dim ctl As New EditBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "MultiTextBox"
                        Dim ctl As New MultiTextBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "CheckBox"
                        Dim ctl As New CheckBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "RadioButton"
                        Dim ctl As New RadioButton(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "BrowseBox"
                        Dim ctl As New BrowseBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "BrowseFileBox"
                        Dim ctl As New BrowseFileBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DropList"
                        Dim ctl As New DropList(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DropTable"
                        Dim ctl As New DropTable(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "StyleBox"
                        Dim ctl As New StyleBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "TreeBox"
                        Dim ctl As New TreeBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DocumentBox"
                        Dim ctl As New DocumentBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DialogBox"
                        Dim ctl As New DialogBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "LinkBox"
                        Dim ctl As New LinkBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    ' The group's children are placed in Gb1 before the group joins its parent. A
                    ' top-level group therefore raises one ControlAdded, and SetToolTip then walks
                    ' the children already inside it.
                    Case "GroupBox"
                        Dim ctl As New GroupBox(objCtl, _karteiBL)
                        InitializeControls(CType(ctl.Gb1, Control), objCtl.Id)
                        ctlToAdd.Controls.Add(ctl)
                    Case "TabBox"
                        Dim ctl As New TabBox(objCtl, _karteiBL)
                        ' Every child of a tab box must be a TabBoxPage; a Nothing result or any
                        ' other type throws.
                        Dim objTabCtls = _karteiBL.Gcf.GetControlInfos(objCtl.DialogId, objCtl.Id)
                        If objTabCtls Is Nothing Then Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0059, objCtl.Id))
                        For Each objTabCtl In objTabCtls
                            If objTabCtl.Typ = "TabBoxPage" Then
                                Dim page As New TabBoxPage(objCtl)
                                ctl.Tbc1.Controls.Add(page)
                                ' The key is built from the page description id, so id 42 gives
                                ' "tab_42".
                                page.Tab.Key = String.Format("tab_{0}", objTabCtl.Id)
                                page.Tab.Text = objTabCtl.Text1
                                InitializeControls(CType(page, Control), objTabCtl.Id)
                            Else
                                Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0060, objCtl.Id, "TabBoxPage".ToString))
                            End If
                        Next objTabCtl
                        ctlToAdd.Controls.Add(ctl)
                        ' The first tab is selected only after the tab box is in its parent and
                        ' has at least one tab.
                        If ctl.Tbc1.Tabs IsNot Nothing AndAlso ctl.Tbc1.Tabs.Count > 0 Then ctl.Tbc1.Tabs(0).Selected = True
                    Case "DialogButton"
                        Dim ctl As New DialogButton(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "SpecialButton"
                        Dim ctl As New SpecialButton(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "PictureBox"
                        Dim ctl As New PictureBox(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    ' Produces no control here; TabBoxPage descriptions are consumed by the TabBox
                    ' branch above.
                    Case "LinkLabel", "TabBoxPage"
                        ' NOP
                    Case "InnerDialog"
                        Dim ctl As New InnerDialog(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "CommandButton"
                        Dim ctl As New CommandButton(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "MultiEditorBox"
                        ' Created only when the multi-editor reports a selection, and added only
                        ' if the new control is visible.
                        If _karteiBL.MultiEditorBoxBL.MultiEditorHasSelected Then
                            Dim ctl As New MultiEditorBox(objCtl, _karteiBL)
                            If ctl.Visible Then ctlToAdd.Controls.Add(ctl)
                        End If
                    Case "ObjectButton"
                        Dim ctl As New ObjectButton(objCtl, _karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    ' An empty Typ is skipped silently; any other unknown type aborts the build
                    ' with an exception.
                    Case Else
                        ' evtl. ist das Feld "Typ" leer
                        If objCtl.Typ <> "" Then Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0061, objCtl.Typ.ToString))
                End Select
            Next
        End If
        GetInfo.Debug.Write("END", "KarteiControlContainer InitializeControls")
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first, so buttons at every nesting level are raised within their own
    ''' parent.
    ''' </summary>
    Private Sub InitializeControlsZorder(ctlCollection As Control.ControlCollection)
        For Each ctl As Control In ctlCollection
            If TypeOf ctl Is BaseButton Then ctl.BringToFront()
            InitializeControlsZorder(ctl.Controls)
        Next
    End Sub

    ''' <summary>
    ''' Fires only for direct children of this container, because nested controls are added to their
    ''' parents first.
    ''' </summary>
    Private Sub KarteiControlContainerControlAdded(sender As Object, e As ControlEventArgs) Handles Me.ControlAdded
        SetOptimalSize(e.Control)
        SetToolTip(e.Control)
    End Sub

    Private Sub SetOptimalSize(ctl As Control)
        ' The sum is stored in an Int16, so bounds beyond 32767 raise an overflow. For example,
        ' Left 100 and Width 250 give 350, which replaces a smaller stored width.
        Dim right As Int16 = ctl.Left + ctl.Width
        If right > _optimalSize.Width Then _optimalSize.Width = right
        Dim bottom As Int16 = ctl.Top + ctl.Height
        If bottom > _optimalSize.Height Then _optimalSize.Height = bottom
    End Sub

    Private Sub SetToolTip(ctl As Control)
        GetInfo.Debug.Write(String.Format("BEGIN Name={0}", ctl.Name), "KarteiControlContainer SetToolTip")
        ' Controls that are not BaseControl get no tooltip and are not searched for children.
        Dim baseCtl As BaseControl = TryCast(ctl, BaseControl)
        If baseCtl.IsNotNull Then
            ' Group and tab boxes get no tooltip of their own; their children are visited instead,
            ' tab children being reached through each page.
            If TypeOf baseCtl Is GroupBox Then
                Dim gb As GroupBox = CType(baseCtl, GroupBox)
                For Each childCtl As Control In gb.Gb1.Controls
                    SetToolTip(childCtl)
                Next childCtl
            ElseIf TypeOf baseCtl Is TabBox Then
                Dim tab As TabBox = CType(baseCtl, TabBox)
                For Each page As Control In tab.Tbc1.Controls
                    For Each childCtl As Control In page.Controls
                        SetToolTip(childCtl)
                    Next childCtl
                Next page
            Else
                Dim toolCtl As Control = Nothing
                If Not String.IsNullOrEmpty(baseCtl.ToolTip) Then
                    Dim ti As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo With {.ToolTipText = baseCtl.ToolTip}
                    ' Select Case True takes the first matching type test, so for a control that
                    ' is several of these types, the earlier branch decides which inner control
                    ' carries the tooltip.
                    Select Case True
                        Case TypeOf baseCtl Is BaseButton
                            Dim btn As BaseButton = CType(baseCtl, BaseButton)
                            toolCtl = btn.Button
                        Case TypeOf baseCtl Is BaseBox
                            Dim box As BaseBox = CType(baseCtl, BaseBox)
                            toolCtl = box.grid.Grid
                        Case TypeOf baseCtl Is CheckBox
                            Dim chk1 As CheckBox = CType(baseCtl, CheckBox)
                            toolCtl = chk1.Chk1
                        Case TypeOf baseCtl Is EditBox
                            Dim edt As EditBox = CType(baseCtl, EditBox)
                            toolCtl = edt.EditorControl
                        Case TypeOf baseCtl Is Label
                            Dim lbl As Label = CType(baseCtl, Label)
                            toolCtl = lbl.Lbl1
                        Case TypeOf baseCtl Is PictureBox
                            Dim pic As PictureBox = CType(baseCtl, PictureBox)
                            toolCtl = pic.Pic1
                        Case TypeOf baseCtl Is TabBox
                            Dim tab As TabBox = CType(baseCtl, TabBox)
                            toolCtl = tab.Tbc1
                    End Select
                    ' Types outside these branches leave toolCtl as Nothing and receive no tooltip
                    ' even when text is set.
                    If toolCtl IsNot Nothing Then Me.UltraToolTipManager1.SetUltraToolTip(toolCtl, ti)
                End If
            End If
        End If
        GetInfo.Debug.Write("END", "KarteiControlContainer SetToolTip")
    End Sub

    ''' <summary>
    ''' A control that is a data control is initialized and not searched further; only containers
    ''' are recursed. Labels are measured again after loading, so nested labels and their loaded
    ''' bounds can enlarge OptimalSize.
    ''' </summary>
    Private Sub InitData(ctlCollection As Control.ControlCollection)
        GetInfo.Debug.Write(String.Format("BEGIN Count={0}", ctlCollection.Count), "KarteiControlContainer InitData")
        For Each ctl As Control In ctlCollection
            If TypeOf ctl Is IDeveloperDataControl Then
                Dim inf As IDeveloperDataControl = CType(ctl, IDeveloperDataControl)
                inf.InitializeData()
                If TypeOf inf Is Label Then SetOptimalSize(ctl)
            ElseIf TypeOf ctl Is IDeveloperContainerControl Then
                Dim cntr As IDeveloperContainerControl = CType(ctl, IDeveloperContainerControl)
                InitData(cntr.GetControls)
            End If
        Next ctl
        GetInfo.Debug.Write("END", "KarteiControlContainer InitData")
    End Sub

    ''' <summary>
    ''' Uses the same traversal as InitData, so exactly the same controls are cleared that are later
    ''' loaded.
    ''' </summary>
    Private Sub ResetData(ctlCollection As Control.ControlCollection)
        GetInfo.Debug.Write(String.Format("BEGIN Count={0}", ctlCollection.Count), "KarteiControlContainer ResetData")
        For Each ctl As Control In ctlCollection
            If TypeOf ctl Is IDeveloperDataControl Then
                Dim inf As IDeveloperDataControl = CType(ctl, IDeveloperDataControl)
                inf.ResetData()
            ElseIf TypeOf ctl Is IDeveloperContainerControl Then
                Dim cntr As IDeveloperContainerControl = CType(ctl, IDeveloperContainerControl)
                ResetData(cntr.GetControls)
            End If
        Next ctl
        GetInfo.Debug.Write("END", "KarteiControlContainer ResetData")
    End Sub

End Class
End Namespace
