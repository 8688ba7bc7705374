' Provides a read-only editor whose drop-down shows a tree built from a DataTable, so the user
' picks a row and that row's column value becomes the control's data. TreeBox reads its settings
' from CtlInfo and creates the nested UltraExplorerTree as the drop-down's control. It fills the
' tree lazily through InitTreeView and InitTree, on the first drop-down or on every one when
' alwaysNew is set. Before a drop-down, the current text and the values of related controls
' preselect the matching node. Enter, or a click on a node's content, hands the row to KarteiBL
' and closes the drop-down. Each tree level is three characters of key length.
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports CynoDor.Fehler
Imports System.Data
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Contracts.Developer

Namespace Win.Controls
	Partial Friend Class TreeBox
		Implements IDeveloperDataControl

		''' <summary>
		''' Set in OnTreeViewMouseDown and read in OnTreeViewMouseUp, so a value is applied only
		''' when the press began on a node's content.
		''' </summary>
		Private _isMouseDownInNodeArea As Boolean
		''' <summary>
		''' Stays Nothing when the control is base read-only, because the drop-down button is hidden
		''' then. HandleDropDown checks for this.
		''' </summary>
		Private _treeView As UltraExplorerTree
		''' <summary>
		''' Filled by InitTreeView and shared with the tree. SetDataValue and both preselection
		''' paths filter it with DataViews.
		''' </summary>
		Private _dt As DataTable
		''' <summary>
		''' Column whose value is shown and stored on selection, and whose value is matched against
		''' the editor text during preselection.
		''' </summary>
		Private _colName As String
		Private _dropDownWidth As Integer
		Private _keyColName As String
		Private _alwaysNew As Boolean
		''' <summary>
		''' Controls found by this table's name under the ControlId item. Each one adds an extra AND
		''' condition on its own column to the preselection filter.
		''' </summary>
		Private _subCtlInfos As List(Of GcfControlInfo)
		Private _autoApply As Boolean
		''' <summary>
		''' Passed to InitTree. The tree compares each row's cancel column with it to mark nodes as
		''' not selectable.
		''' </summary>
		Private _cancelValue As Double = -1

		''' <summary>
		''' Only builds the components. CtlInfo-dependent setup is skipped and _treeView stays
		''' Nothing.
		''' </summary>
		Public Sub New()
			InitializeComponent()
		End Sub

		Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
			MyBase.New(ctlInfo, karteiBL)
			' Any failure during setup is wrapped with CtlInfo, so the error names the configured
			' control.
			Try
				InitializeComponent()
				Me.InitializeControl()
				Me.InitializeData()
			Catch ex As Exception
				Throw New DeveloperException(Me.CtlInfo, ex)
			End Try
		End Sub

		Private Sub InitializeControl()
			Dim dropDownButton As DropDownEditorButton = CType(Cmb1.ButtonsRight("TreeView"), DropDownEditorButton)

			' Text cannot be typed; it changes only through tree selection, InitializeData or
			' ResetData.
			Cmb1.ReadOnly = True
			If IsBaseReadonly() Then
				Cmb1.BackColor = GetBgColor(True)
			Else
				Cmb1.BackColor = SystemColors.ControlLightLight
			End If
			Cmb1.DisplayStyle = GetDisplayStyle()
			_colName = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Spaltenname)
			Dim spaltenAbstandStr As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SubSpaltenAbstand)
			' Val lets non-numeric or empty text become 0. A positive factor scales the dialog's
			' column spacing, for example 3 × 40 = 120 pixels of drop-down width. Zero or less
			' falls back to the editor's width.
			Dim spaltenAbstand As Integer = CInt(Val(spaltenAbstandStr))
			If spaltenAbstand > 0 Then
				spaltenAbstand = KarteiBL.DlgInfo.SpaltenAbstand * spaltenAbstand
			End If
			_keyColName = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.KeySpalte)
			' Rows are identified by this key column, which defaults to "ID" when no key column is
			' configured.
			If _keyColName = "" Then _keyColName = "ID"

			If IsBaseReadonly() Then dropDownButton.Visible = False
			If dropDownButton.Visible Then
				If spaltenAbstand > 0 Then
					_dropDownWidth = spaltenAbstand
				Else
					_dropDownWidth = Cmb1.Width
				End If
				_treeView = New UltraExplorerTree() With {
					.Visible = False
				}
				Dim devFontStyle As GcfStyleInfo.DeveloperFontStyle = Me.GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.GCF_Controls)
				_treeView.Font = devFontStyle.Font
				_treeView.Appearance.ForeColor = devFontStyle.ForeColor

				AddHandler _treeView.MouseUp, AddressOf OnTreeViewMouseUp

				AddHandler _treeView.MouseDown, AddressOf OnTreeViewMouseDown

				AddHandler _treeView.KeyDown, AddressOf OnTreeViewKeyDown

				' The tree becomes the drop-down's content. It is still empty here; nodes are
				' built on the first drop-down.
				dropDownButton.Control = _treeView
			End If
		End Sub

		''' <summary>
		''' Initialisiert die Daten bei der Initialisierung der Kartei
		''' </summary>
		Friend Sub InitializeData()
			' Shows the stored value as text. The tree is not touched, and selection is matched
			' against this text only when the list is opened.
			Cmb1.Text = CStr(KarteiBL.GetDataValue(CtlInfo))
		End Sub

		''' <summary>
		''' Tabellendaten in das Steuerelement ubertragen
		''' Bereits in Initialize selbst enthalten, brauchst nicht mehr aufgerufen zu werden
		''' </summary>
		Private Sub IDeveloperDataControl_InitializeData() Implements IDeveloperDataControl.InitializeData
			InitializeData()
		End Sub

		Friend Sub ResetData()
			' Clears only the displayed text. Tree nodes and the current selection remain.
			Cmb1.Text = ""
		End Sub

		Private Sub IDeveloperDataControl_ResetData() Implements IDeveloperDataControl.ResetData
			ResetData()
		End Sub

		''' <summary>
		''' Nur wenn noch nicht definiert oder alwaysNew Flag gedrückt
		''' </summary>
		Private Sub InitTreeView()
			' Reloads the table on every call, so with alwaysNew set each drop-down reflects
			' current data.
			_dt = KarteiBL.GetTreeBoxDataTable(CtlInfo)


			Dim strVal As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.showCancel)
			Dim showCancelValue As Boolean
			' Empty configuration items keep the defaults: False, 0, or the field's existing
			' value.
			If strVal <> "" Then showCancelValue = CBool(strVal)

			strVal = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ExpandLevel)
			Dim expandLevelValue As Boolean
			Dim expLevel As Integer
			If strVal <> "" Then expLevel = CInt(strVal)

			strVal = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.alwaysNew)
			If strVal <> "" Then _alwaysNew = CBool(strVal)

			strVal = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ReadOnly)
			' The ReadOnly item is stored in expandLevelValue and passed to InitTree as its
			' onlyRead argument, where it tags every node "NoSelect".
			If strVal <> "" Then expandLevelValue = CBool(strVal)

			strVal = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.AutoApply)
			If strVal <> "" Then _autoApply = CBool(strVal)

			strVal = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.CancelValue)
			If strVal <> "" Then _cancelValue = CDbl(strVal)


			_subCtlInfos = KarteiBL.Gcf.GetControlInfosByFunktionValue(CtlInfo, IGcfControlInfo.ItemNameEnum.ControlId, _dt.TableName)

			' The height is fixed at 250 pixels; the width comes from InitializeControl.
			_treeView.Size = New Size(_dropDownWidth, 250)
			_treeView.InitTree(_dt, CtlInfo, showCancelValue, expLevel, expandLevelValue, _keyColName, _cancelValue)
		End Sub

		''' <summary>
		''' Verwaltet die Node-Selection
		''' </summary>
		Private Sub SetDataValue(tree As UltraExplorerTree)
			' Resolves the drop-down that hosts the tree, so the editor value can be set and the
			' drop-down closed.
			Dim dropDown As DropDownEditorButton = DropDownEditorButton.FromControl(tree)
			Dim errorMessage As String = Nothing
			Dim hadSelection As Boolean

			If tree IsNot Nothing AndAlso _treeView.IsInitialized AndAlso dropDown IsNot Nothing Then
				If tree.SelectedNodes.Count > 0 Then
					' Nodes tagged "NoSelect" (read-only or cancel-value rows) are ignored and the
					' drop-down stays open.
					If CStr(tree.SelectedNodes(0).Tag) <> "NoSelect" Then
						Dim newSelectKey As String
						newSelectKey = tree.SelectedNodes(0).Key
						If newSelectKey <> "" Then
							Dim showDv As New DataView(_dt)
							showDv.RowFilter = _keyColName & "=" & CynoDor.Data.ADO.Tools.HQ(newSelectKey)
							If showDv.Count > 0 Then
								If _colName <> "" Then
									Dim sv As String = CStr(showDv(0)(_colName))
									If sv <> "" Then
										dropDown.Editor.Value = sv 'setting tables value and trying to save it
										' Hands the whole DataRow to KarteiBL, not just the shown
										' value, so other columns of the row can be stored as
										' well.
										KarteiBL.SetTableDataValue(CtlInfo, showDv(0).Row, errorMessage)
										If errorMessage IsNot Nothing AndAlso errorMessage <> "" Then
											' The message is only shown. The selection still
											' counts, and ApplyData still runs when _autoApply is
											' set.
											CynoDor.Win.Dialogs.MessageBox.ShowInfo(errorMessage)
										End If
										hadSelection = True
										If _autoApply Then
											KarteiBL.ApplyData()
										End If
									End If
								End If
							End If
							' The drop-down closes only when a non-empty value was applied.
							' Otherwise it stays open for another choice.
							If hadSelection Then dropDown.CloseUp()
						End If
					End If
				End If
			End If
		End Sub

		Private Sub OnTreeViewKeyDown(sender As Object, e As KeyEventArgs)
			Try
				If e.KeyCode = Keys.Enter Then
					Dim tree As UltraExplorerTree = CType(sender, UltraExplorerTree)
					SetDataValue(tree)
				ElseIf e.KeyCode = Keys.Escape Then
					Dim tree As UltraExplorerTree = CType(sender, UltraExplorerTree)
					Dim dropDown As DropDownEditorButton = DropDownEditorButton.FromControl(tree)
					' Escape closes without changing the value.
					dropDown.CloseUp()
				End If
			Catch ex As Exception
				Globals.Info.Message.Show(ex)
			End Try
		End Sub

		Private Sub OnTreeViewMouseUp(sender As Object, e As MouseEventArgs)
			Try
				If _isMouseDownInNodeArea Then
					Dim tree As UltraExplorerTree = CType(sender, UltraExplorerTree)
					SetDataValue(tree)
				End If
			Catch ex As Exception
				Globals.Info.Message.Show(ex)
			End Try
		End Sub

		Private Sub OnTreeViewMouseDown(sender As Object, e As MouseEventArgs)
			Try
				_isMouseDownInNodeArea = False

				' Only left presses can arm a selection. Presses on the expansion indicator or
				' outside any node's client area leave the flag False, so expanding a branch does
				' not apply a value.
				If e.Button = MouseButtons.Left Then
					Dim tree As UltraExplorerTree = CType(sender, UltraExplorerTree)
					If tree IsNot Nothing AndAlso _treeView.IsInitialized Then
						Dim ue As Infragistics.Win.UIElement = tree.UIElement.ElementFromPoint(New Point(e.X, e.Y))
						If ue IsNot Nothing Then
							If Not TypeOf ue Is ExpansionIndicatorUIElement Then
								If ue.GetAncestor(GetType(NodeClientAreaUIElement)) IsNot Nothing Then
									_isMouseDownInNodeArea = True
								End If
							End If
						End If
					End If
				End If
			Catch ex As Exception
				Globals.Info.Message.Show(ex)
			End Try
		End Sub

		Private Sub Cmb1BeforeEditorButtonDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles Cmb1.BeforeEditorButtonDropDown
			' A VB Static local in an instance method is kept per TreeBox instance. It makes the
			' first drop-down build the tree, while _alwaysNew (itself read inside InitTreeView)
			' forces a rebuild each time.
			Static initialized As Boolean
			Dim colNameNavi As String
			Try
				If e.Button.Key = "TreeView" Then
					If (Not initialized) OrElse _alwaysNew Then
						InitTreeView()
						initialized = True
					End If
					If _treeView IsNot Nothing AndAlso _treeView.IsInitialized Then
						Dim markLine As String = e.Button.Editor.CurrentEditText
						' With no current value on an Int32, Int64 or Decimal column, the filter
						' looks for -1 instead of an empty value that could not be compared with a
						' number.
						If StringExtensions.IsEmpty(markLine) Then
							' if welcher type eine Int oder Decimal ist muss auf -1 gesetzt werden
							Dim t As System.Type = _dt.Columns(_colName).DataType
							Select Case t.ToString
								Case "System.Int32", "System.Int64", "System.Decimal" ' Float ist nicht korrekt
									markLine = "-1"
							End Select
						End If

						markLine = Data.ADO.Tools.HQ(markLine)
						Dim sFilter As String = String.Format("{0}={1}", _colName, markLine)
						If _subCtlInfos IsNot Nothing Then
							Dim subCtlInfoX As GcfControlInfo
							For Each subCtlInfoX In _subCtlInfos
								colNameNavi = subCtlInfoX.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Spaltenname)
								Dim val As String = CStr(KarteiBL.GetDataValue(subCtlInfoX))
								' Each related control narrows the match to rows whose column
								' equals that control's current value, so the preselected node
								' fits the whole record.
								sFilter += String.Format(" AND {0}={1}", colNameNavi, Data.ADO.Tools.HQ(val))
							Next
						End If

						Dim markDv As New DataView(_dt)
						markDv.RowFilter = sFilter
						If markDv.Count > 0 Then
							' Selects the first matching row's node. If nothing matches, the
							' previous selection stays.
							_treeView.SelectNode(CStr(markDv(0)(_keyColName)))
						End If
					End If
				End If
			Catch ex As EvaluateException
				' DataView filters raise EvaluateException when compared types clash. The wrapper
				' asks the user to check that the mapped columns' data types match. The drop-down
				' is not cancelled here.
				Dim ex2 As New EvaluateException("Bitte überprüfen Sie, ob die Datentypen der zugeordneten Tabellenspalten übereinstimmen!",
				ex)
				Globals.Info.Message.Show(ex2)
			Catch ex As Exception
				Globals.Info.Message.Show(ex)
				' Any other failure cancels opening the drop-down.
				e.Cancel = True
			End Try
		End Sub

		Private Sub Cmb1KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Cmb1.KeyDown
			Try
				If e.KeyCode = System.Windows.Forms.Keys.Down Then
					' Down toggles the drop-down, giving keyboard access besides the button.
					HandleDropDown()
				End If
			Catch ex As Exception
				Globals.Info.Message.Show(ex)
			End Try
		End Sub

		Private Sub HandleDropDown()
			Dim dropDownButton As DropDownEditorButton = CType(Cmb1.ButtonsRight("TreeView"), DropDownEditorButton)
			If dropDownButton IsNot Nothing AndAlso _treeView IsNot Nothing Then
				' Builds the tree when it has no nodes yet, without touching the Static flag in
				' Cmb1BeforeEditorButtonDropDown.
				If Not _treeView.IsInitialized Then InitTreeView()
				If Not dropDownButton.IsDroppedDown Then
					'Text im Tree vorselektieren
					Dim markDv As New DataView(_dt)
					' Preselection here matches only the display column against the text; related
					' controls are not included.
					markDv.RowFilter = String.Format("{0}={1}", _colName, Data.ADO.Tools.HQ(Cmb1.Text))
					If markDv.Count > 0 Then
						_treeView.SelectNode(CStr(markDv(0)(_keyColName)))
					End If

					dropDownButton.DropDown()
				Else
					dropDownButton.CloseUp()
				End If
			End If
		End Sub

		''' <summary>
		''' Ein zusätzliches Control um Infragistics-Bugs zu umgehen
		''' </summary>
		Friend Class UltraExplorerTree
			Inherits UltraTree

			Friend Sub New()
				MyBase.New()
				' IsInitialized stays False until Initialize builds nodes. TreeBox checks it
				' before using selections.
				_isInitialized = False
			End Sub

			Friend ReadOnly Property IsInitialized As Boolean
				Get
					Return _isInitialized
				End Get
			End Property

			''' <summary>
			''' Stores all settings and rebuilds from scratch. The cancel column defaults to "X",
			''' the text column to "Typ", and a negative expand level becomes 0.
			''' </summary>
			Friend Sub InitTree(dt As DataTable, ctlInfo As GcfControlInfo, showCancel As Boolean, expLevel As Integer, onlyRead As Boolean, keyColName As String, cancelValue As Double)
				_showCancel = showCancel
				_expandLevel = expLevel
				_readOnly = onlyRead
				_keyColName = keyColName
				_cancelValue = cancelValue
				_cancelCol = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.cancelCol)
				If _cancelCol = "" Then _cancelCol = "X"
				_typCol = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.TypCol)
				If _typCol = "" Then _typCol = "Typ"
				_dt = dt
				If _expandLevel < 0 Then _expandLevel = 0
				' Reset so that Initialize does not return early and the nodes are rebuilt with
				' the new data.
				_isInitialized = False
				Me.Initialize()
			End Sub

			Private Sub Initialize()
				' Runs once per InitTree call. Each InitTree call stores the new settings and
				' rebuilds the nodes.
				If _isInitialized Then Return

				' A cancel value of 0 switches to -1 when any row's cancel column holds -1.
				If _cancelValue = 0 Then
					Dim cancelDv As New DataView(_dt)
					cancelDv.RowFilter = _cancelCol & "=-1"
					If cancelDv.Count > 0 Then _cancelValue = -1
				End If


				_isInitialized = True

				Me.Override.SelectionType = SelectType.Single
				Me.Override.AllowCopy = Infragistics.Win.DefaultableBoolean.False
				Me.Override.AllowCut = Infragistics.Win.DefaultableBoolean.False
				Me.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
				Me.Override.AllowPaste = Infragistics.Win.DefaultableBoolean.False
				Me.Override.ShowExpansionIndicator = ShowExpansionIndicator.CheckOnExpand

				' Runs after _isInitialized is set, so a FindClosestNode call during node creation
				' cannot re-enter Initialize.
				CreateNodes()
			End Sub

			Private Sub CreateNodes()
				Me.Nodes.Clear()
				Dim lastNode As UltraTreeNode = Nothing
				Dim nodeText As String
				Dim actLvl As Integer

				Dim nodeLvl As Integer
				Dim keyDv As New DataView(_dt)
				' Sorting by key is what builds the hierarchy. Placement below uses only key
				' length and the previous node, so each parent key must sort before its
				' descendants, as with keys like "001", "001001", "001002".
				keyDv.Sort = _keyColName


				If keyDv.Count > 0 Then
					For idx As Integer = 0 To keyDv.Count - 1
						Dim values As String = CStr(keyDv(idx)(_keyColName))
						' Behandlung der Workaround „000-Keys" als Abschnitts-Überschrift 
						If values.StartsWithIC("000") Then
							' Keys starting with "000" produce no node and leave lastNode
							' unchanged.
							Continue For
						End If

						Dim X As Double = CDbl(keyDv(idx)(_cancelCol))
						If _showCancel AndAlso X <> _cancelValue Then
							' With showCancel set, rows whose cancel column differs from the
							' cancel value get the number in braces, for example "{2} " before the
							' type text.
							nodeText = "{" & CStr(X) & "} "
						Else
							nodeText = ""
						End If
						nodeText += CStr(keyDv(idx)(_typCol))

						Dim subNode As New UltraTreeNode() With {
							.Text = nodeText,
							.Key = values
						}
						If _readOnly Then subNode.Tag = "NoSelect"

						' Three key characters per level: a length of 3 gives level 0, 6 gives
						' level 1, and 9 gives level 2.
						nodeLvl = CInt(values.Length / 3 - 1)
						If lastNode IsNot Nothing Then
							actLvl = CInt((lastNode.Key.Length / 3) - 1)
						End If

						' Expands levels below expandLevel − 1. An expandLevel of 2 expands only
						' root nodes, while 0 or 1 expands none.
						If nodeLvl < _expandLevel - 1 Then subNode.Expanded = True

						If nodeLvl = 0 Then
							' ROOT Node
							If X = _cancelValue Then
								subNode.Tag = "NoSelect"
							End If
							lastNode = subNode
							Me.Nodes.Add(subNode)
						Else
							If X = _cancelValue Then subNode.Tag = "NoSelect" ' auch hier 2. Methode
							' Climbs actLvl − nodeLvl + 1 parents to reach the new node's parent.
							' For example, after "001002003" (level 2), "001004" (level 1) climbs
							' two steps to "001".
							If nodeLvl < actLvl Then
								' SubNode of some Items above
								For i As Integer = 0 To actLvl - nodeLvl
									lastNode = lastNode.Parent
								Next
							ElseIf nodeLvl = actLvl Then
								' A sibling of the previous node gets the same parent. A deeper
								' node simply becomes a child of lastNode.
								lastNode = lastNode.Parent
							End If

							' SubNode of lastNode
							lastNode.Nodes.Add(subNode)
							lastNode = subNode
						End If
					Next
				End If
			End Sub

			''' <summary>
			''' Despite its name, the parameter receives a key value from the callers, which is
			''' looked up in the key column.
			''' </summary>
			Friend Sub SelectNode(nodeText As String)
				Dim nextNode As UltraTreeNode = FindClosestNode(nodeText)
				If nextNode IsNot Nothing Then
					Me.SelectedNodes.Clear()
					nextNode.Selected = True
					Me.ActiveNode = nextNode
					nextNode.BringIntoView(False)
				End If
			End Sub

			Private Function FindClosestNode(nodeId As String) As UltraTreeNode
				If Not _isInitialized Then Initialize()

				If Me.Nodes.Count = 0 Then Return Nothing

				' An empty id selects the first root node, or the next visible node if that root
				' is hidden.
				If nodeId = Nothing OrElse nodeId.Length = 0 Then
					If Me.Nodes(0).Visible Then
						Return Me.Nodes(0)
					Else
						Return Me.Nodes(0).NextVisibleNode
					End If
				Else
					Dim sv As New DataView(_dt)
					Dim markLine As String = _keyColName & "=" & Data.ADO.Tools.HQ(nodeId)
					sv.RowFilter = markLine
					If sv.Count > 0 Then
						' Returns Nothing when the key has no row or when that row was skipped as
						' a "000" key.
						Return Me.GetNodeByKey(CStr(sv(0)(_keyColName)))
					Else
						Return Nothing
					End If
				End If
			End Function

			Private Sub UltraExplorerTreeClick(sender As Object, e As EventArgs) Handles Me.Click
				Try
					' Open dropDown start and handle click event there
					If Me.SelectedNodes.Count > 0 Then
						' Clicking a node with children toggles it and clears the selection. A
						' parent therefore acts as an expander, and SetDataValue finds nothing
						' selected.
						If Me.SelectedNodes(0).HasNodes Then
							Me.SelectedNodes(0).Toggle()
							Me.SelectedNodes.Clear()
						End If
					End If
				Catch ex As Exception
					Globals.Info.Message.Show(ex)
				End Try
			End Sub

			Private _isInitialized As Boolean
			Private _showCancel As Boolean
			Private _expandLevel As Integer
			Private _readOnly As Boolean
			Private _dt As DataTable
			Private _keyColName As String
			Private _cancelValue As Double
			Private _cancelCol As String = "X"
			Private _typCol As String = "Typ"
		End Class
	End Class
End Namespace
