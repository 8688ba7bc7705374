' Builds a dialog's user interface at run time from control descriptions supplied by the KarteiBL
' configuration, and keeps the controls' data in step with that object. Initialize throws away the
' old controls and then builds the new tree recursively through InitializeControls. It then fixes
' the stacking order, resets and loads the data, and signals the KarteiBL. The ControlAdded
' handler runs as each top-level control is added: it grows the optimal size and assigns tooltips,
' reaching nested controls by walking group and tab containers. After that, DataPositionChanged
' events from the KarteiBL reload the data into the existing controls.
Imports System.ComponentModel
Namespace Win.Controls
Partial Class KarteiControlContainer
    ''' <summary>
    ''' Declared WithEvents, so assigning it in Initialize hooks DataPositionChanged, and assigning
    ''' a new instance unhooks the old one.
    ''' </summary>
    Private WithEvents _karteiBL As KarteiBL
    ''' <summary>
    ''' Grows only, from the 10x10 seed set in Initialize, as controls are added or labels are
    ''' reloaded.
    ''' </summary>
    Private _optimalSize As Size     'enthält die maximale Größe aller enthaltenen ctls, wird für Skalierung verwendet

#Region "Initialisierung"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Steuerelemente neu aufbauen und initialisieren
    ''' </summary>
    Friend Sub Initialize(ByVal bl As KarteiBL)

        Info.Debug.Write("BEGIN", "KarteiControlContainer Initialize")

        Me._karteiBL = bl

        'Infos lesen und Controls erzeugen
        _optimalSize = New Size(10, 10)
        ' The children are copied to an array before clearing, because disposing a WinForms
        ' control also removes it from its parent's collection, which would change the collection
        ' while it is being enumerated.
        Dim oldControls(Me.Controls.Count - 1) As Control
        Me.Controls.CopyTo(oldControls, 0)
        Me.Controls.Clear()
        For Each oldCtl As Control In oldControls
            oldCtl.Dispose()
        Next
        ' Passing parentControlId 0 asks for the dialog's top-level control descriptions.
        Me.InitializeControls(CType(Me, Control))

        'sicherstellen dass ButtonBoxen nach vorne gebracht werden
        'sonst könnten sie vom TabBoxPage verdeckt werden
        Me.InitializeControlsZorder(Me.Controls)

        'Daten zurücksetzen und initialisieren
        Me.ResetData(Me.Controls)
        ' Data is reset before it is initialized, so values left over from the controls'
        ' construction do not survive into the freshly loaded state.
        Me.InitData(Me.Controls)

        'Signale vom KarteiFenster zurücksetzen
        Me._karteiBL.DialogDataRefreshed()
        ' These calls come after the data load, so the KarteiBL is told about a dialog whose
        ' controls are already filled.
        Me._karteiBL.DialogOpened()

        Info.Debug.Write("END", "KarteiControlContainer Initialize")
    End Sub

    ''' <summary>
    ''' Only meaningful after Initialize. It covers the right and bottom edges of the top-level
    ''' controls and of labels.
    ''' </summary>
    Friend ReadOnly Property OptimalSize() As Size
        Get
            Return Me._optimalSize
        End Get
    End Property

#End Region

#Region "EVENTS"

    ''' <summary>
    ''' On each data position change the controls are reloaded in place, without ResetData and
    ''' without rebuilding. Any exception is shown to the user and not passed back to the KarteiBL.
    ''' </summary>
    Private Sub DataPositionChanged(ByVal currentDataPosition As Integer) Handles _karteiBL.DataPositionChanged
        Try
            'Daten und Items aktualisieren
            Me.InitData(Me.Controls)
            Me._karteiBL.DialogDataRefreshed()
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

#End Region

#Region "Inner Steuerelement erstellen"

    ''' <summary>
    ''' Builds one level of controls under parentControlId and recurses for GroupBox and TabBox
    ''' content. A Nothing list adds nothing. An empty type string is skipped silently, and an
    ''' unknown type throws with ERR_0061.
    ''' </summary>
    Private Sub InitializeControls(ByRef ctlToAdd As Control, Optional ByVal parentControlId As Int64 = 0)
        Info.Debug.Write("BEGIN", "KarteiControlContainer InitializeControls")

        'Infos auslesen
        Dim Infos As List(Of Contracts.Developer.IGcfControlInfo) = Me._karteiBL.Gcf.GetControlInfos(Me._karteiBL.DlgInfo.ID, parentControlId)

        'Steuerelemente erzeugen
        If Infos.IsNotNull Then
            ' Each item is cast to the concrete GcfControlInfo, so a list element of another
            ' IGcfControlInfo implementation raises an InvalidCastException.
            For Each ctlInfo As Project.ManagementData.Config.GcfControlInfo In Infos
                Select Case ctlInfo.Typ
                    Case "Label"
                        Dim ctl As New Label(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "EditBox"
                        Dim ctl As New EditBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "MultiTextBox"
                        Dim ctl As New MultiTextBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "CheckBox"
                        Dim ctl As New CheckBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "RadioButton"
                        Dim ctl As New RadioButton(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "BrowseBox"
                        Dim ctl As New BrowseBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "BrowseFileBox"
                        Dim ctl As New BrowseFileBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DropList"
                        Dim ctl As New DropList(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DropTable"
                        Dim ctl As New DropTable(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "StyleBox"
                        Dim ctl As New StyleBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "TreeBox"
                        Dim ctl As New TreeBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DocumentBox"
                        Dim ctl As New DocumentBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "DialogBox"
                        Dim ctl As New DialogBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "LinkBox"
                        Dim ctl As New LinkBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)

                        'container_control
                    Case "GroupBox"
                        ' The group's children are built into Gb1 before the group is added to its
                        ' parent. This order matters, because the ControlAdded handler walks Gb1
                        ' to assign tooltips at the moment of adding.
                        Dim ctl As New GroupBox(ctlInfo, Me._karteiBL)
                        'Iterationsschritt
                        InitializeControls(CType(ctl.Gb1, Control), ctlInfo.Id)
                        ctlToAdd.Controls.Add(ctl)

                    ' A TabBox must have child descriptions, and every one must be a TabBoxPage. A
                    ' Nothing list throws ERR_0059, and any other child type throws ERR_0060 with
                    ' the TabBox id.
                    Case "TabBox"
                        Dim ctl As New TabBox(ctlInfo, Me._karteiBL)

                        'TabBoxPage erzeugen und Tabpage hinzufügen
                        'Information aus der Config lesen, um die TabPage zu erzeugen
                        Dim TabPageInfos As List(Of Contracts.Developer.IGcfControlInfo) = Me._karteiBL.Gcf.GetControlInfos(ctlInfo.DialogId, ctlInfo.Id)
                        If TabPageInfos Is Nothing Then
                            Throw New Exception(String.Format(Resources.Resources.ERR_0059, ctlInfo.Id))
                        End If

                        For Each pageInfo As Project.ManagementData.Config.GcfControlInfo In TabPageInfos
                            If pageInfo.Typ = "TabBoxPage" Then
                                Dim pageCtl As New TabBoxPage(ctlInfo)

                                'hinzufügen
                                ctl.Tbc1.Controls.Add(pageCtl)
                                ' The key is built from the page id, so page id 42 gives key
                                ' "tab_42".
                                pageCtl.Tab.Key = String.Format("tab_{0}", pageInfo.Id)
                                pageCtl.Tab.Text = pageInfo.Text1
                                ' Each page is filled before the TabBox is added to its parent,
                                ' for the same tooltip reason as the GroupBox.
                                InitializeControls(CType(pageCtl, Control), pageInfo.Id)
                            Else
                                Throw New Exception(String.Format(Resources.Resources.ERR_0060, ctlInfo.Id, "TabBoxPage".ToString))
                            End If
                        Next

                        'TabBox dem übergeordneten Steuerelement hinzufügen
                        ctlToAdd.Controls.Add(ctl)

                        'die erste Tab selektieren
                        If Not ctl.Tbc1.Tabs Is Nothing AndAlso ctl.Tbc1.Tabs.Count > 0 Then ctl.Tbc1.Tabs(0).Selected = True

                        'Button Steuerelemente
                    Case "DialogButton"
                        Dim ctl As New DialogButton(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "SpecialButton"
                        Dim ctl As New SpecialButton(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    Case "PictureBox"
                        Dim ctl As New PictureBox(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)

                        'Steuerelement, das nicht überprüft wird -> wird in den ContainerControls erzeugt
                    Case "LinkLabel", "TabBoxPage"

                    ' LinkLabel and TabBoxPage entries are deliberately ignored at this level;
                    ' TabBoxPage is only built inside the TabBox case above.
                    Case "InnerDialog"
                        Dim ctl As New InnerDialog(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)

                    Case "CommandButton"
                        Dim ctl As New CommandButton(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)
                    ' Built only while the MultiEditorBoxBL reports a selection, and added only if
                    ' the new control reports itself visible.
                    Case "MultiEditorBox"
                        'MultiEditorBox wird nur erzeugt, wenn ein Editor geöffnet ist
                        If Me._karteiBL.MultiEditorBoxBL.MultiEditorHasSelected Then
                            Dim ctl As New MultiEditorBox(ctlInfo, Me._karteiBL)
                            If ctl.Visible Then ctlToAdd.Controls.Add(ctl)
                        End If
                    Case "ObjectButton"
                        Dim ctl As New ObjectButton(ctlInfo, Me._karteiBL)
                        ctlToAdd.Controls.Add(ctl)

                        'Steuerelement nicht bekannt -> Exception erzeugen
                    Case Else
                        If ctlInfo.Typ <> "" Then
                            Throw New Exception(String.Format(Resources.Resources.ERR_0061, ctlInfo.Typ.ToString))
                        End If
                End Select

            Next
        End If

        Info.Debug.Write("END", "KarteiControlContainer InitializeControls")
    End Sub

    ''' <summary>
    ''' Walks the whole control tree depth first and brings every BaseButton to the front within its
    ''' own parent, so no sibling (such as a tab page) can cover it.
    ''' </summary>
    Private Sub InitializeControlsZorder(ByVal ctlCollection As System.Windows.Forms.Control.ControlCollection)
        For Each ctl As Control In ctlCollection
            If TypeOf (ctl) Is BaseButton Then
                ctl.BringToFront()
            End If
            InitializeControlsZorder(ctl.Controls)
        Next
    End Sub

#End Region

#Region "ToolTip einstellen"

    ''' <summary>
    ''' Fires only for direct children of this container. Nested controls are reached through the
    ''' recursion in SetToolTip and are not counted by SetOptimalSize here.
    ''' </summary>
    Private Sub KarteiControlContainerControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        'Maximale größe ermitteln
        Me.SetOptimalSize(e.Control)
        Me.SetToolTip(e.Control)
    End Sub

    ''' <summary>
    ''' Uses the control's right and bottom edges relative to its own parent. For example, Left 20
    ''' with Width 100 raises the width to at least 120. CShort throws an OverflowException if an
    ''' edge exceeds 32767.
    ''' </summary>
    Private Sub SetOptimalSize(ctl As Control)
        Dim value As Int16 = CShort(ctl.Left + ctl.Width)
        If value > Me._optimalSize.Width Then
            Me._optimalSize.Width = value
        End If
        value = CShort(ctl.Top + ctl.Height)
        If value > Me._optimalSize.Height Then
            Me._optimalSize.Height = value
        End If
    End Sub

    ''' <summary>
    ''' Controls that are not a BaseControl are ignored. GroupBox and TabBox get no tooltip of their
    ''' own; the method instead recurses into the group's children and into each tab page's
    ''' children.
    ''' </summary>
    Private Sub SetToolTip(ctl As Control)
        Info.Debug.Write(String.Format("BEGIN Name={0}", ctl.Name), "KarteiControlContainer SetToolTip")

        Dim BaseCtl As BaseControl = TryCast(ctl, BaseControl)
        If BaseCtl.IsNotNull Then
            If TypeOf (BaseCtl) Is GroupBox Then
                Dim GroupBoxCtl As GroupBox = CType(BaseCtl, GroupBox)
                For Each childCtl As Control In GroupBoxCtl.Gb1.Controls
                    SetToolTip(childCtl)
                Next

            ElseIf TypeOf (BaseCtl) Is TabBox Then
                Dim TabBoxCtl As TabBox = CType(BaseCtl, TabBox)

                For Each tabPage As Control In TabBoxCtl.Tbc1.Controls
                    For Each childCtl As Control In tabPage.Controls
                        SetToolTip(childCtl)
                    Next
                Next

            Else
                'Behandlung für bestehende BaseCtl
                Dim toolTipControl As Control = Nothing

                ' A tooltip is attached only when text is set. Which inner control receives it
                ' depends on the first matching type below, and a type matching none of them gets
                ' no tooltip.
                If Not String.IsNullOrEmpty(BaseCtl.ToolTip) Then
                    Dim ttpInfo As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo

                    ttpInfo.ToolTipText = BaseCtl.ToolTip

                    If TypeOf (BaseCtl) Is baseButton Then
                        Dim baseButtonCtl As BaseButton = CType(BaseCtl, BaseButton)
                        toolTipControl = baseButtonCtl.Button

                    ElseIf TypeOf (BaseCtl) Is BaseBox Then
                        Dim baseBoxCtl As BaseBox = CType(BaseCtl, BaseBox)
                        toolTipControl = baseBoxCtl.grid.Grid

                    ElseIf TypeOf (BaseCtl) Is CheckBox Then
                        Dim CheckBoxCtl As CheckBox = CType(BaseCtl, CheckBox)
                        toolTipControl = CheckBoxCtl.Chk1

                    ElseIf TypeOf (BaseCtl) Is EditBox Then
                        'hier wird weder der obere lbl1, noch der edt1 für toolTip zugewiesen,
                        'sondern nur der untere lbl2 bzw. edt2, der der Veränderung der Zeilenanzahl angepasst wird.
                        'bei Veränderung der Zeilenanzahl werden die oberen edt1 und lbl1 Ctl nach oben bzw. unten verschoben
                        Dim EditBoxCtl As EditBox = CType(BaseCtl, EditBox)
                        toolTipControl = EditBoxCtl.EditorControl

                    ElseIf TypeOf (BaseCtl) Is label Then
                        Dim LabelCtl As Label = CType(BaseCtl, Label)
                        toolTipControl = LabelCtl.Lbl1

                    ElseIf TypeOf (BaseCtl) Is PictureBox Then
                        Dim PictureBoxCtl As PictureBox = CType(BaseCtl, PictureBox)
                        toolTipControl = PictureBoxCtl.Pic1

                    ElseIf TypeOf (BaseCtl) Is tabBox Then
                        Dim TabBoxCtl As TabBox = CType(BaseCtl, TabBox)
                        toolTipControl = TabBoxCtl.Tbc1

                    End If

                    If toolTipControl IsNot Nothing Then
                        ' The tooltip is registered on the inner control that takes the mouse
                        ' (button, grid, check box, editor, label or picture), not on the wrapping
                        ' BaseControl.
                        Me.UltraToolTipManager1.SetUltraToolTip(toolTipControl, ttpInfo)

                    End If

                End If

            End If
        End If

        Info.Debug.Write("END", "KarteiControlContainer SetToolTip")
    End Sub

#End Region

#Region "Daten im Steuerelement aktualisieren"

    ''' <summary>
    ''' Loads data into every IDeveloperDataControl in the tree and descends through
    ''' IDeveloperContainerControl.GetControls. A control that implements both interfaces is treated
    ''' only as a data control, so its children are not visited.
    ''' </summary>
    Private Sub InitData(ByVal ctlCollection As System.Windows.Forms.Control.ControlCollection)
        Info.Debug.Write(String.Format("BEGIN Count={0}", ctlCollection.Count), "KarteiControlContainer InitData")

        For Each ctl As Control In ctlCollection
            If TypeOf ctl Is IDeveloperDataControl Then
                Dim DatenCallback As IDeveloperDataControl = CType(ctl, IDeveloperDataControl)
                DatenCallback.InitializeData()
                ' Labels are measured again after their data is loaded. Nested labels are measured
                ' too, but by coordinates relative to their own parent.
                If TypeOf DatenCallback Is Label Then
                    Me.SetOptimalSize(ctl)
                End If
            ElseIf TypeOf ctl Is IDeveloperContainerControl Then
                Dim containerControlCallback As IDeveloperContainerControl = CType(ctl, IDeveloperContainerControl)
                Me.InitData(containerControlCallback.GetControls)
            End If
        Next

        Info.Debug.Write("END", "KarteiControlContainer InitData")
    End Sub

    ''' <summary>
    ''' Mirrors InitData's traversal and its data-before-container precedence, but calls ResetData
    ''' and does not touch the optimal size.
    ''' </summary>
    Private Sub ResetData(ByVal ctlCollection As System.Windows.Forms.Control.ControlCollection)
        Info.Debug.Write(String.Format("BEGIN Count={0}", ctlCollection.Count), "KarteiControlContainer ResetData")

        For Each ctl As Control In ctlCollection
            If TypeOf ctl Is IDeveloperDataControl Then
                Dim DatenCallback As IDeveloperDataControl = CType(ctl, IDeveloperDataControl)
                DatenCallback.ResetData()
            ElseIf TypeOf ctl Is IDeveloperContainerControl Then
                Dim containerControlCallback As IDeveloperContainerControl = CType(ctl, IDeveloperContainerControl)
                Me.ResetData(containerControlCallback.GetControls)
            End If
        Next

        Info.Debug.Write("END", "KarteiControlContainer ResetData")
    End Sub

#End Region

End Class
End Namespace
