' Provides a read-only text field whose drop-down button opens a tree built from a data table. The
' user picks an entry there; its display column is shown in the field, and its whole row is handed
' to KarteiBL for storage. The constructor sets up the button and the nested UltraExplorerTree
' from the control's function items. The table is loaded by InitTreeView on the first drop-down,
' or on every drop-down when configured. Before the tree opens, the field text and the values of
' dependent controls are matched against the table to preselect a node. Enter, or a left click on
' a node body, then runs SetDataValue, which writes back and closes the drop-down.
Imports CynoDor.ApplicationInfoDev
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data.ADO.Tools
Imports CynoDor.Fehler
Imports CynoDor.Win.Dialogs

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree

Namespace Controls
Friend Class TreeBox
    Inherits BaseLabeled
    Implements CynoDor.IDeveloperDataControl

    ''' <summary>
    ''' Set on MouseDown only when the left button lands inside a node's client area and not on its
    ''' expansion indicator. MouseUp commits only when this is true, so clicking a plus/minus sign
    ''' or empty space picks nothing.
    ''' </summary>
    Private _isMouseDownInNodeArea As Boolean

#Region "Variablen"
    ''' <summary>
    ''' Created only when the drop-down button is visible. In read-only mode it stays Nothing and
    ''' HandleDropDown does nothing.
    ''' </summary>
    Private _treeView As UltraExplorerTree
    ''' <summary>
    ''' Loaded by InitTreeView and shared by SetDataValue, the preselection filters and the nested
    ''' tree, so every lookup works on the same rows.
    ''' </summary>
    Private _dt As DataTable
    ''' <summary>
    ''' Display column from function item 6. Its value is written into the text field, and the field
    ''' text is matched against it to preselect a node.
    ''' </summary>
    Private _colName As String
    Private _dropDownWidth As Integer
    ''' <summary>
    ''' Key column from function item 23, falling back to "ID". Its values become node keys and
    ''' encode the tree level.
    ''' </summary>
    Private _keyColName As String
#End Region

    ''' <summary>
    ''' Filled by InitTreeView from function items 18, 27 and 28. _cancelValue keeps -1 when item 28
    ''' is empty and is passed to the tree as the value that marks a row as not selectable.
    ''' </summary>
    Private _alwaysNew As Boolean
    ''' <summary>
    ''' Controls whose function item 5 names the loaded table. Their current values narrow the
    ''' preselection filter.
    ''' </summary>
    Private _subCtlInfos As GcfControlInfo()
    Private _autoApply As Boolean
    Private _cancelValue As Double = -1

#Region "Konstruktor"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Any failure during setup is rethrown as a DeveloperException carrying this control's info.
    ''' </summary>
    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            InitializeControl()

            InitializeData()

        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub
#End Region

#Region "Control Initialisierung"
    Private Sub InitializeControl()
        ' The button with key "TreeView" must exist on Cmb1. If it is missing, this line throws,
        ' and the constructor wraps the error.
        Dim txtButton As DropDownEditorButton = DirectCast(Cmb1.ButtonsRight("TreeView"), DropDownEditorButton)

        '2010-04-28
        Cmb1.ReadOnly = True
        ' The field never accepts typing; only its colour distinguishes a read-only base control.
        If IsBaseReadonly() Then
            Cmb1.BackColor = GetBgColor(True)
        Else
            Cmb1.BackColor = SystemColors.ControlLightLight
        End If

        Cmb1.DisplayStyle = GetDisplayStyle()

        _colName = CtlInfo.GetFunktionItemValue(6)

        ' Breite des Eingabefeldes
        Dim sWidth As String = CtlInfo.GetFunktionItemValue(8)

        ' Val yields 0 for empty or non-numeric text, which keeps the drop-down as wide as the
        ' field. Otherwise the value counts columns: 5 with a SpaltenAbstand of 20 gives 100
        ' pixels.
        Dim iWidth As Integer = CInt(Val(sWidth))
        If iWidth > 0 Then
            iWidth = Me.KarteiBL.DlgInfo.SpaltenAbstand * iWidth
        End If

        _keyColName = CtlInfo.GetFunktionItemValue(23)
        If _keyColName = "" Then
            _keyColName = "ID"
        End If

        ' Hiding the button in read-only mode also skips creating the tree below, so no drop-down
        ' can open.
        If IsBaseReadonly() Then
            txtButton.Visible = False
        End If

        If txtButton.Visible Then
            If iWidth > 0 Then
                _dropDownWidth = iWidth
            Else
                _dropDownWidth = Cmb1.Width
            End If
            ' The tree is created empty and hidden; its nodes are built later by InitTreeView.
            _treeView = New UltraExplorerTree
            _treeView.Visible = False

            Dim devFont As GcfStyleInfo.DeveloperFontStyle = Me.GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.GridData)
            _treeView.Font = devFont.Font
            _treeView.Appearance.ForeColor = devFont.ForeColor

            AddHandler _treeView.MouseUp, AddressOf OnTreeViewMouseUp
            AddHandler _treeView.MouseDown, AddressOf OnTreeViewMouseDown
            AddHandler _treeView.KeyDown, AddressOf OnTreeViewKeyDown
            txtButton.Control = _treeView
        End If
    End Sub
#End Region

#Region "Datentransfer"
    Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        ' Node preselection later depends on this text matching a value of the display column.
        Cmb1.Text = CStr(KarteiBL.GetDataValue(CtlInfo))
    End Sub

    Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
        Cmb1.Text = ""
    End Sub

    ''' <summary>
    ''' Reloads the table, reads tree options from function items 16 to 19, 27 and 28, and rebuilds
    ''' the tree; empty items keep their defaults. CBool, CInt and CDbl throw on item text they
    ''' cannot convert. _treeView must already exist when this runs.
    ''' </summary>
    Private Sub InitTreeView()
        ' Daten besorgen
        _dt = KarteiBL.GetTreeBoxDataTable(CtlInfo)

        ' Initialisieren
        Dim value As String
        Dim bShowCancel As Boolean
        Dim iExpandLevel As Integer
        Dim bReadOnly As Boolean

        value = CtlInfo.GetFunktionItemValue(16)
        If value <> "" Then
            bShowCancel = CBool(value)
        End If

        ' Aufklappen nach Ebene
        value = CtlInfo.GetFunktionItemValue(17)
        If value <> "" Then
            iExpandLevel = CInt(value)
        End If
        ' Neuselektion immer initialisieren?
        value = CtlInfo.GetFunktionItemValue(18)
        If value <> "" Then
            _alwaysNew = CBool(value)
        End If
        ' nur Anzeigen, wenn Schlüssel gefüllt?
        value = CtlInfo.GetFunktionItemValue(19)
        If value <> "" Then
            bReadOnly = CBool(value)
        End If
        ' soll der Wert nach der Eingabe direkt in den Datarow übertragen werden?
        value = CtlInfo.GetFunktionItemValue(27)
        If value <> "" Then
            _autoApply = CBool(value)
        End If
        ' soll bei Wert 'x' (gelöscht) nichts gewählt werden? (Default: -1)
        value = CtlInfo.GetFunktionItemValue(28)
        If value <> "" Then
            _cancelValue = CDbl(value)
        End If

        ' Collected here because the table name is known only after loading.
        _subCtlInfos = Me.KarteiBL.Gcf.GetControlInfosByFunktionValue(CtlInfo, 5, _dt.TableName)
        ' Width comes from InitializeControl; the height is fixed at 250 pixels.
        _treeView.Size = New Size(_dropDownWidth, 250)
        _treeView.InitTree(_dt, CtlInfo, bShowCancel, iExpandLevel, bReadOnly, _keyColName, _cancelValue)
    End Sub

    ''' <summary>
    ''' Commits only when every check passes: a node is selected, it is not tagged "NoSelect", its
    ''' key is not empty, a row with that key exists, and its display text is not empty. Only then
    ''' is the text written, the row handed to SetTableDataValue and the drop-down closed. Otherwise
    ''' it stays open with nothing changed.
    ''' </summary>
    Private Sub SetDataValue(ByVal tree As UltraExplorerTree)
        Dim txtButton As DropDownEditorButton = DropDownEditorButton.FromControl(tree)
        Dim errorMsg As String = Nothing
        Dim closeDropDown As Boolean

        If tree IsNot Nothing AndAlso _treeView.IsInitialized AndAlso txtButton IsNot Nothing Then
            If tree.SelectedNodes.Count > 0 Then
                If CStr(tree.SelectedNodes(0).Tag) <> "NoSelect" Then
                    Dim nodeID As String = tree.SelectedNodes(0).Key
                    If nodeID <> "" Then
                        Dim dv As DataView = New DataView(_dt)
                        dv.RowFilter = _keyColName & "=" & HQ(nodeID)
                        If dv.Count > 0 Then
                            If _colName <> "" Then
                                Dim textString As String = CStr(dv.Item(0)(_colName))
                                If textString <> "" Then
                                    txtButton.Editor.Value = textString
                                    ' errorMsg is filled by reference. A non-empty message is
                                    ' shown as information, but the drop-down still closes and
                                    ' auto-apply still runs.
                                    Me.KarteiBL.SetTableDataValue(CtlInfo, dv.Item(0).Row, errorMsg)
                                    If errorMsg IsNot Nothing AndAlso errorMsg <> "" Then
                                        MessageBox.ShowInfo(errorMsg)
                                    End If
                                    closeDropDown = True
                                    ' With function item 27 set, the value is applied at once
                                    ' instead of waiting for a later apply.
                                    If _autoApply Then
                                        Me.KarteiBL.ApplyData()
                                    End If
                                End If
                            End If
                        End If
                        If closeDropDown Then
                            txtButton.CloseUp()
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Enter commits the selection like a mouse click; Escape closes the drop-down without changing
    ''' anything.
    ''' </summary>
    Private Sub OnTreeViewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then
                Dim tree As UltraExplorerTree = DirectCast(sender, UltraExplorerTree)
                SetDataValue(tree)
            ElseIf e.KeyCode = Keys.Escape Then
                Dim tree As UltraExplorerTree = DirectCast(sender, UltraExplorerTree)
                Dim txtButton As DropDownEditorButton = DropDownEditorButton.FromControl(tree)
                txtButton.CloseUp()
            End If
        Catch ex As Exception
            GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Commits only for a press that started on a node body, as recorded by OnTreeViewMouseDown.
    ''' </summary>
    Private Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            If _isMouseDownInNodeArea Then
                Dim tree As UltraExplorerTree = DirectCast(sender, UltraExplorerTree)
                SetDataValue(tree)
            End If
        Catch ex As Exception
            GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hit-tests the press position: the element must lie inside a NodeClientAreaUIElement and must
    ''' not itself be an expansion indicator. The flag is cleared first, so a previous press never
    ''' carries over.
    ''' </summary>
    Private Sub OnTreeViewMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            _isMouseDownInNodeArea = False
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim tree As UltraExplorerTree = DirectCast(sender, UltraExplorerTree)
                If tree IsNot Nothing AndAlso _treeView.IsInitialized Then
                    Dim element As Infragistics.Win.UIElement = tree.UIElement.ElementFromPoint(New System.Drawing.Point(e.X, e.Y))
                    If element IsNot Nothing Then
                        If Not TypeOf element Is ExpansionIndicatorUIElement AndAlso element.GetAncestor(GetType(NodeClientAreaUIElement)) IsNot Nothing Then
                            _isMouseDownInNodeArea = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GetInfo.Message.Show(ex)
        End Try
    End Sub


    Private Sub Cmb1BeforeEditorButtonDropDown(sender As System.Object, e As BeforeEditorButtonDropDownEventArgs) Handles Cmb1.BeforeEditorButtonDropDown
        ' A Static local in an instance method keeps its value per instance. The table is
        ' therefore loaded only on the first drop-down, unless _alwaysNew requests a reload each
        ' time.
        Static _starter As Boolean
        Try
            ' nur den TreeViewButton behandeln
            If e.Button.Key = "TreeView" Then
                If Not _starter OrElse _alwaysNew Then
                    InitTreeView()
                    _starter = True
                End If

                ' If loading produced no initialized tree, the drop-down opens without
                ' preselection.
                If _treeView Is Nothing OrElse Not _treeView.IsInitialized Then
                    Return
                End If

                Dim strFind As String = e.Button.Editor.CurrentEditText

                ' For Int32, Int64 or Decimal display columns, empty text becomes "-1", so the
                ' filter compares against a number rather than empty text.
                If StringExtensions.IsEmpty(strFind) Then
                    Dim t As Type = _dt.Columns(_colName).DataType
                    Select Case t.ToString
                        Case "System.Int32", "System.Int64", "System.Decimal"
                            strFind = "-1"
                    End Select
                End If

                strFind = HQ(strFind)

                ' With display column Name and sub-controls for columns A and B, the filter reads
                ' "Name=<text> AND A=<A's value> AND B=<B's value>". The preselected row must
                ' therefore match all dependent selections.
                Dim dvFilter As String = String.Format("{0}={1}", _colName, strFind)
                If _subCtlInfos IsNot Nothing Then
                    Dim subGcfCtlInfo As GcfControlInfo
                    Dim sColName As String
                    For Each subGcfCtlInfo In _subCtlInfos
                        sColName = subGcfCtlInfo.GetFunktionItemValue(6)
                        dvFilter = dvFilter & String.Format(" AND {0}={1}", sColName, HQ(CStr(KarteiBL.GetDataValue(subGcfCtlInfo))))
                    Next
                End If

                Dim dv As DataView = New DataView(_dt)
                dv.RowFilter = dvFilter

                ' Only the first matching row is used; with no match, the current tree selection
                ' is left unchanged.
                If dv.Count > 0 Then
                    _treeView.SelectNode(CStr(dv.Item(0)(_keyColName)))
                End If
            End If

        Catch ex As EvaluateException
            ' Reached when the filter compares mismatched types. The message points to the column
            ' types, and unlike other errors the drop-down is not cancelled.
            Dim evalEx As New EvaluateException("Bitte überprüfen Sie, ob die Datentypen der zugeordneten Tabellenspalten übereinstimmen!", ex)

            GetInfo.Message.Show(evalEx)
        Catch ex As Exception
            GetInfo.Message.Show(ex)
            e.Cancel = True
        End Try
    End Sub

    Private Sub Cmb1KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Cmb1.KeyDown
        Try
            If e.KeyCode = Keys.Down Then HandleDropDown()
        Catch ex As Exception
            GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Down key toggles the drop-down. When it is closed, this loads the tree if needed,
    ''' preselects by the field text alone without the sub-control conditions, and opens it; when it
    ''' is open, this closes it.
    ''' </summary>
    Private Sub HandleDropDown()
        Dim txtButton As DropDownEditorButton = DirectCast(Cmb1.ButtonsRight("TreeView"), DropDownEditorButton)
        If txtButton IsNot Nothing AndAlso _treeView IsNot Nothing Then
            If Not _treeView.IsInitialized Then
                InitTreeView()
            End If
            If txtButton.IsDroppedDown = False Then
                Dim dv As DataView = New DataView(_dt)
                dv.RowFilter = String.Format("{0}={1}", _colName, HQ(Cmb1.Text))
                If dv.Count > 0 Then
                    _treeView.SelectNode(CStr(dv.Item(0)(_keyColName)))
                End If
                txtButton.DropDown()
            Else
                txtButton.CloseUp()
            End If
        End If
    End Sub

#Region "UltraExplorerTree"

    ''' <summary>
    ''' Builds its nodes from a flat table whose sorted key strings encode the hierarchy, three
    ''' characters per level. Rows it must not offer are tagged "NoSelect".
    ''' </summary>
    Friend Class UltraExplorerTree
        Inherits UltraTree

        Private _isInitialized As Boolean = False
        Private _showCancel As Boolean
        Private _expandLevel As Integer
        Private _readOnly As Boolean
        Private _dt As DataTable
        Private _keyColName As String
        Private _cancelValue As Double
        ''' <summary>
        ''' Defaults for the cancel and text columns, overwritten from function items 30 and 31 in
        ''' InitTree when those are not empty.
        ''' </summary>
        Private _cancelCol As String = "X"
        Private _typCol As String = "Typ"

        Friend Sub New()
            Try
            Catch ex As Exception
                GetInfo.Message.Show(ex)
            End Try
        End Sub

        Friend ReadOnly Property IsInitialized() As Boolean
            Get
                Return _isInitialized
            End Get
        End Property

        ''' <summary>
        ''' Stores the options, clamps a negative expand level to 0 and clears _isInitialized, so
        ''' Initialize rebuilds the nodes even if the tree was built before.
        ''' </summary>
        Friend Sub InitTree(ByVal dt As DataTable, ByVal ctlInfo As GcfControlInfo, ByVal showCancel As Boolean,
                            ByVal expLevel As Integer, ByVal onlyRead As Boolean, ByVal keyColName As String, ByVal cancelValue As Double)
            _showCancel = showCancel
            _expandLevel = expLevel
            _readOnly = onlyRead
            _keyColName = keyColName
            _cancelValue = cancelValue
            _cancelCol = ctlInfo.GetFunktionItemValue(30)
            If _cancelCol = "" Then _cancelCol = "X" ' Default
            _typCol = ctlInfo.GetFunktionItemValue(31)
            If _typCol = "" Then _typCol = "Typ" ' Default
            _dt = dt

            If _expandLevel < 0 Then _expandLevel = 0 'Default
            _isInitialized = False
            Initialize()
        End Sub

        Private Sub Initialize()
            ' Nodes are built once per call of InitTree. After that build, this returns at once.
            If _isInitialized Then Return

            ' A cancel value of 0 is replaced by -1 when at least one row holds -1 in the cancel
            ' column; otherwise 0 stays.
            If _cancelValue = 0 Then
                Dim dv As DataView = New DataView(_dt)
                dv.RowFilter = _cancelCol & "=-1"
                If dv.Count > 0 Then
                    _cancelValue = -1
                End If
            End If

            _isInitialized = True

            Me.Override.SelectionType = SelectType.Single
            Me.Override.AllowCopy = DefaultableBoolean.False
            Me.Override.AllowCut = DefaultableBoolean.False
            Me.Override.AllowDelete = DefaultableBoolean.False
            Me.Override.AllowPaste = DefaultableBoolean.False
            Me.Override.ShowExpansionIndicator = ShowExpansionIndicator.CheckOnExpand

            CreateNodes()
        End Sub

        ''' <summary>
        ''' Relies on the key sort: a parent key such as "001" sorts before its children "001001"
        ''' and "001002". Walking the rows in order lets each row attach to the last node or to one
        ''' of its ancestors.
        ''' </summary>
        Private Sub CreateNodes()
            Dim nodeText As String
            Dim node As UltraTreeNode
            Dim currentLevel As Integer
            Dim lastLevel As Integer

            Nodes.Clear()
            Dim lastNode As UltraTreeNode = Nothing
            Dim dv As DataView = New DataView(_dt)
            dv.Sort = _keyColName

            If dv.Count = 0 Then Return

            Dim maxIndex As Integer = dv.Count - 1
            For cnt As Integer = 0 To maxIndex
                Dim nodeKey As String = CStr(dv.Item(cnt).Item(_keyColName))

                ' Keys beginning with "000" are skipped, together with any descendants sharing
                ' that prefix.
                If nodeKey.StartsWithIC("000") Then Continue For

                ' Every row must hold a numeric value in the cancel column; CDbl throws on DBNull
                ' or non-numeric text.
                Dim canc As Double = CDbl(dv.Item(cnt).Item(_cancelCol))

                ' Text bestimmen - schon mal mit "Typ" probieren
                If _showCancel AndAlso canc <> _cancelValue Then
                    ' With showCancel on, a row whose cancel value differs from the marker gets
                    ' that value as a prefix. For example, cancel 2 and text "Bolt" gives "{2}
                    ' Bolt".
                    nodeText = "{" & CStr(canc) & "} "
                Else
                    nodeText = ""
                End If

                nodeText = nodeText & CStr(dv.Item(cnt).Item(_typCol))

                ' Neuen Node initialisieren und Level bestimmen
                node = New UltraTreeNode
                node.Text = nodeText
                node.Key = nodeKey
                If _readOnly Then
                    node.Tag = "NoSelect"
                End If

                ' The level follows key length: "001" is level 0, "001004" level 1 and "001004002"
                ' level 2.
                currentLevel = CInt(nodeKey.Length / 3 - 1)
                If lastNode IsNot Nothing Then
                    lastLevel = CInt(lastNode.Key.Length / 3 - 1)
                End If
                ' An expand level of 3 expands levels 0 and 1, showing nodes down to level 2.
                ' Levels 0 and 1 leave everything collapsed.
                If currentLevel < _expandLevel - 1 Then
                    node.Expanded = True
                End If

                If currentLevel = 0 Then
                    ' Rows carrying the cancel marker stay visible but cannot be committed by
                    ' SetDataValue.
                    If canc = _cancelValue Then
                        node.Tag = "NoSelect"
                    End If

                    lastNode = node
                    Nodes.Add(node)
                Else
                    If canc = _cancelValue Then
                        node.Tag = "NoSelect"
                    End If

                    ' From a deeper last node, the code climbs lastLevel - currentLevel + 1 steps
                    ' to reach the new node's parent. With the last node at level 3 and the new
                    ' one at level 1, it climbs three times, to the level-0 parent. At the same
                    ' level it climbs once, to the shared parent. A deeper new node attaches
                    ' directly under the last node.
                    If currentLevel < lastLevel Then
                        For newLevel As Integer = 0 To lastLevel - currentLevel
                            lastNode = lastNode.Parent
                        Next
                    ElseIf currentLevel = lastLevel Then
                        lastNode = lastNode.Parent
                    End If

                    lastNode.Nodes.Add(node)
                    lastNode = node
                End If
            Next
        End Sub

        ''' <summary>
        ''' Despite the parameter name, callers pass key values. The selection is cleared first, the
        ''' node becomes the active one, and it is scrolled into view.
        ''' </summary>
        Friend Sub SelectNode(ByVal nodeText As String)
            Dim node As UltraTreeNode = FindClosestNode(nodeText)
            If node IsNot Nothing Then
                SelectedNodes.Clear()
                node.Selected = True
                ActiveNode = node
                node.BringIntoView(False)
            End If
        End Sub

        ''' <summary>
        ''' An empty ID returns the first root, or the next visible node if that root is hidden.
        ''' Otherwise the key is checked against the table first, so an unknown key returns Nothing
        ''' without searching the tree.
        ''' </summary>
        Private Function FindClosestNode(ByVal nodeID As String) As UltraTreeNode
            If Not _isInitialized Then Initialize()
            If Nodes.Count = 0 Then Return Nothing

            If nodeID = Nothing OrElse nodeID.Length = 0 Then
                If Nodes(0).Visible Then
                    Return Nodes(0)
                Else
                    Return Nodes(0).NextVisibleNode
                End If
            Else
                Dim dv As DataView = New DataView(_dt)
                Dim sFilter As String = _keyColName & "=" & HQ(nodeID)
                dv.RowFilter = sFilter
                If dv.Count > 0 Then
                    Return GetNodeByKey(CStr(dv.Item(0)(_keyColName)))
                Else
                    Return Nothing
                End If
            End If
        End Function

#Region "Ereignisbehandlung"
        ''' <summary>
        ''' Clicking a node with children toggles its expansion and clears the selection.
        ''' SetDataValue finds nothing to commit while no node is selected.
        ''' </summary>
        Private Sub UltraExplorerTreeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
            Try
                If SelectedNodes.Count > 0 Then
                    If SelectedNodes(0).HasNodes Then
                        SelectedNodes(0).Toggle()
                        SelectedNodes.Clear()
                    End If
                End If
            Catch ex As Exception
                GetInfo.Message.Show(ex)
            End Try
        End Sub
#End Region

    End Class

#End Region
End Class
End Namespace
