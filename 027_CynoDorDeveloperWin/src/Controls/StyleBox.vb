' Shows a style name in a read-only combo box and lets the user pick another one from a drop-down
' tree built from the application's "{AppName}_Styles" table. The constructor runs
' InitializeControl before InitializeData. InitializeControl rewrites the control's Funktion
' string, fetches the drop-table info and checks the style columns, and InitializeData relies on
' all three. The tree is filled once, on the first drop-down, with one root per Gruppe value and
' one child per style row whose Zielebene matches the dialog's table. Enter, or a left click in a
' node's area, copies the chosen row's value into the editor, writes it back through KarteiBL and
' closes the drop-down. The style table and the selected row are cached in fields, and activating
' a node clears the row cache so the next read follows the new node.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data
Imports CynoDor.Data.ADO

Namespace Controls

	Friend Class StyleBox
		Inherits BaseLabeled
		Implements IDeveloperDataControl

#Region "Members"

		''' <summary>
		''' Set on a left mouse-down only when the click lands inside a node's client area; mouse-up
		''' applies the value only while it is true.
		''' </summary>
		Private _isMouseDownInNodeArea As Boolean
		Private _dropTree As TreeBox.UltraExplorerTree
		Private _colName As String
		Private _keyColName As String
		Private _autoApply As Boolean
		''' <summary>
		''' Drop-table description from BL, with its link table, display column and key column
		''' overridden in InitializeControl; the filters and the tree sizing read it.
		''' </summary>
		Private _dropInfo As KarteiBL.DropTableInfo

		' Tabellen-Spaltennamen
		Const ColnameTargetTable As String = "Zielebene"
		Const ColnameGroup As String = "Gruppe"
		Const ColnameKey As String = "Name"
		Const ColnameKey2 As String = "NameKey"
		Const ColnameKeycol As String = "NameSpalte"

#End Region

#Region "Constructors"

		Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
			MyBase.New(ctlInfo, karteiBL)
			Try
				InitializeComponent()
				InitializeControl()
				InitializeData()

			Catch ex As Exception
				' Any failure during setup is rethrown wrapped together with the control info.
				Throw New Fehler.DeveloperException(CtlInfo, ex)
			End Try
		End Sub

		''' <summary>
		''' Builds only the designer components; _dropInfo and the tree stay unset, so the data
		''' methods depend on the other constructor's initialization.
		''' </summary>
		Public Sub New()
			InitializeComponent()
		End Sub

#End Region

#Region "Dialog Event Handler"

		''' <summary>
		''' Zuweisen der Anzeigewerte an die AnzeigeControls (interne Kommunikation mit dem Eltern UC)
		''' </summary>
		''' <exception cref="Fehler.DeveloperException">Fehler bei der&nbsp;Initialisierung</exception>
		Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
			Try
				' Kopfdaten   
				Dim targetCol As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SpalteCol)
				' Single quotes are doubled so the value stays one string literal in the DataView
				' filter, e.g. O'Neil becomes Name = 'O''Neil'.
				Dim filter = $"{_dropInfo.LinkTabKeyColName} = '{Convert.ToString(BL.GetDataValue(CtlInfo)).Replace("'", "''")}'"
				Dim dv = New DataView(DtStyles, filter, _dropInfo.LinkTabKeyColName, DataViewRowState.CurrentRows)
				' With no matching style the combo box keeps its current value; otherwise the
				' first row sorted by the key column supplies its SpalteCol cell.
				If dv.Count > 0 Then
					Combobox.Value = dv(0).Item(targetCol)
				End If
			Catch ex As Exception
				Throw New Fehler.DeveloperException(CtlInfo, ex)
			End Try
		End Sub

		''' <summary>
		''' Zurücksetzen der Anzeigewerte an die AnzeigeControls
		''' </summary>
		Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
			' Only the displayed text is cleared; the cached style row is left as it is.
			Combobox.Text = ""
		End Sub

#End Region

#Region "Dialog Methods & Funktions"

		''' <summary>
		''' Zugriffsrecht auf die selektierte TreeView-Node
		''' </summary>
		''' <value></value>
		Private Property ActiveNode As Infragistics.Win.UltraWinTree.UltraTreeNode
			Get
				Return _dropTree.ActiveNode
			End Get
			Set(value As Infragistics.Win.UltraWinTree.UltraTreeNode)
				_dropTree.ActiveNode = value
				' Clearing first leaves exactly one selected node once the new one is marked.
				_dropTree.SelectedNodes.Clear()
				_dropTree.ActiveNode.Selected = True
				_dropTree.ActiveNode.BringIntoView()
				' Drops the cached row so DrStyle re-reads the Tag of the node that was just
				' activated.
				_drStyle = Nothing
			End Set
		End Property

		''' <summary>
		''' Styles-Wertetabelle
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		Private ReadOnly Property DtStyles As DataTable
			Get
				' Loaded once per control, using whatever DbSpalte holds at first access; later
				' reads reuse the same table.
				If IsNothing(_dtStyles) Then
					_dtStyles = BL.GetDropTableValues(_dropInfo, CtlInfo.DbSpalte, False, True)
				End If

				Return _dtStyles
			End Get
		End Property
		Private _dtStyles As DataTable

		''' <summary>
		''' Zugriff auf die selektierte Style-Daten-Row
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		Private ReadOnly Property DrStyle As DataRow
			Get
				' Filled lazily from the active node's Tag; stays Nothing when that Tag is not a
				' DataRow.
				If IsNothing(_drStyle) Then
					_drStyle = TryCast(ActiveNode.Tag, DataRow)
				End If

				Return _drStyle
			End Get
		End Property
		Private _drStyle As DataRow

		''' <summary>
		''' Datenzeile der aktuellen CatalogInfo
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		Private ReadOnly Property DrData As DataRow
			Get
				' Caches the first row of the background table of the current selection.
				If IsNothing(_drData) Then
					Dim dt As DataTable = KarteiBL.GetBackgroundDataTable(KarteiBL.GetSelectionNameCurrent)
					_drData = dt.Rows(0)
				End If
				Return _drData
			End Get
		End Property
		Private _drData As DataRow

		Private Property IsReadonly As Boolean

		Private ReadOnly Property StyleTablename As String
			Get
				' E.g. AppName "Demo" gives "Demo_Styles".
				Return $"{KarteiBL.Gcf.AppName}_Styles"
			End Get
		End Property

		Private ReadOnly Property CtlFunktionTable As String
			Get
				Return $"Table={StyleTablename};"
			End Get
		End Property

		Private ReadOnly Property CtlFunktionValues As String
			Get
				Return $"Values={ColnameGroup},{ColnameKey};"
			End Get
		End Property

		Private ReadOnly Property CtlFunktionKeyCol As String
			Get
				Return $"KeyCol={ColnameKey};"
			End Get
		End Property

		Private ReadOnly Property CtlFunktionValue As String
			Get
				' The space before the semicolon is part of the item and must match exactly for
				' CtlFunctionOriginal to strip it.
				Return $"Value={ColnameKey} ;"
			End Get
		End Property

		Private ReadOnly Property CtlFunktionAutoApply As String
			Get
				Return $"AutoApply=True;"
			End Get
		End Property

		Private ReadOnly Property CtlFunctionOriginal As String
			Get
				' Strips each fixed item by exact substring match so that rebuilding never
				' duplicates them; items with other values or spacing stay in the remainder.
				Return CtlInfo.Funktion.Replace(CtlFunktionTable, "").Replace(CtlFunktionValues, "").Replace(CtlFunktionKeyCol, "").Replace(CtlFunktionValue, "").Replace(CtlFunktionAutoApply, "")
			End Get
		End Property

		Private ReadOnly Property CtlFunktion As String
			Get
				' Fixed items come first, then the rest, e.g. "Table=Demo_Styles;Foo=1;" becomes
				' "Table=Demo_Styles;Values=Gruppe,Name;KeyCol=Name;Value=Name
				' ;AutoApply=True;Foo=1;".
				Return CtlFunktionTable & CtlFunktionValues & CtlFunktionKeyCol & CtlFunktionValue & CtlFunktionAutoApply & CtlFunctionOriginal
			End Get
		End Property

		''' <summary>
		''' Steuerelementeigenschaften setzen und initialisieren
		''' </summary>
		Private Sub InitializeControl()
			' Readonly-Schalter vorbesetzen
			Dim sTableName As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle)
			' Evaluated before Funktion is rewritten, so the Tabelle item still comes from the
			' configured string. A non-empty table other than the style table, or any
			' MapActivateElement, makes the drop-down refuse to open.
			IsReadonly = (IsBaseReadonly() OrElse (sTableName <> "" And sTableName <> StyleTablename) _
									 OrElse (CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.MapActivateElement) <> ""))

			' Funktion aus Tabellenname und Spaltenname bauen
			CtlInfo.Funktion = CtlFunktion
			' Fetched after the rewrite so that the drop info reads the style-table items.
			_dropInfo = BL.GetDropTableInfo(CtlInfo)

			' Tabellen- und Spaltennamen festlegen, wegen Caption bei Tabellen-Spalte-Zuordnung
			With _dropInfo
				.LinkTabName = StyleTablename
				.LinkTabColumns = New List(Of GcfDialogInfo.Column)
				.LinkTabVisibleValue = ColnameKey
				.LinkTabKeyColName = ColnameKey
			End With

			' #################################################################
			' Alle Spalten prüfen
			' #################################################################
			CheckColumn(ColnameGroup, StyleTablename)
			' Each check throws on a missing column, so a style table lacking any of the five
			' columns aborts construction.
			CheckColumn(ColnameKey, StyleTablename)
			CheckColumn(ColnameKey2, StyleTablename)
			CheckColumn(ColnameKeycol, StyleTablename)
			CheckColumn(ColnameTargetTable, StyleTablename)
			Dim colName As String = String.Empty
			' The NameSpalte value of the first style row becomes the bound column only when none
			' is assigned; an empty table leaves it empty.
			If DtStyles.Rows.Count > 0 Then
				colName = DataTools.GetTrimmedRecValueS(DtStyles.Rows(0), ColnameKeycol)
			End If
			If String.IsNullOrEmpty(CtlInfo.DbSpalte) Then ' Falls keine Spalte zugeordnet, zuordnen
				CtlInfo.DbSpalte = colName
			End If

			' Textcontrol einrichten
			Dim autoApply As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.AutoApply)
			If autoApply <> "" Then
				' Converts text such as "True"; text that is not convertible throws and aborts
				' construction.
				_autoApply = CType(autoApply, Boolean)
			End If

			' Button für UltraExplorerTree
			Dim brighButton = DirectCast(Combobox.ButtonsRight("DropTree"), Infragistics.Win.UltraWinEditors.DropDownEditorButton) 'Explorer-Style

			' Typing is blocked, so values come only from the tree.
			Combobox.ReadOnly = True ' Eingabe unterdrücken
			If IsBaseReadonly() Then
				Combobox.BackColor = GetBgColor(True) ' Kündigung
			Else
				Combobox.BackColor = SystemColors.ControlLightLight ' Aktive Anwendung
			End If
			Combobox.DisplayStyle = GetDisplayStyle()

			_colName = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SpalteCol)
			_keyColName = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.KeyColName)
			If IsBaseReadonly() Then
				' Hiding the button for base-readonly controls also skips the tree creation below,
				' which leaves _dropTree as Nothing.
				brighButton.Visible = False
			End If

			' TreeView einrichten
			If brighButton.Visible Then ' nur wenn Klapp-Button sichtbar
				' Created hidden and handed to the button as its drop-down control; the handlers
				' wired here are the only paths by which a value is chosen.
				_dropTree = New TreeBox.UltraExplorerTree With {.Visible = False} ' ist, TreeView initialisieren
				Dim fontStyle As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.DropTreeStyle)
				_dropTree.Font = fontStyle.Font
				_dropTree.Appearance.ForeColor = fontStyle.ForeColor
				AddHandler _dropTree.MouseUp, AddressOf TreeView_MouseUp
				AddHandler _dropTree.MouseDown, AddressOf TreeView_MouseDown
				AddHandler _dropTree.KeyDown, AddressOf Treeview_KeyDown
				brighButton.Control = _dropTree
			End If
		End Sub

		''' <summary>
		''' Spalte prüfen
		''' </summary>
		''' <param name="colName"></param>
		Private Sub CheckColumn(colName As String, tableName As String)
			If Not DtStyles.Columns.Contains(colName) Then
				Throw New Exception($"Spalte {colName.Highlight} in Tabelle {tableName.Highlight} nicht gefunden!")
			End If
		End Sub

		''' <summary>
		''' DropTree mit Daten füllen
		''' </summary>
		Private Sub InitDropTree()
			With _dropTree

				For Each dr As DataRow In DtStyles.Rows

					' #################################################################
					' Tabellenliste für ZielTabelle filtern
					' #################################################################
					If Not KarteiBL.GetDialogInfo().Tabelle.IsEqual(dr(ColnameTargetTable).ToString, True) Then
						' Rows aimed at another target table are left out of the tree.
						Continue For
					End If

					' #################################################################
					' Parent-Node suchen oder neu instanzieren
					' #################################################################
					Dim groupText As String = dr(ColnameGroup).ToString
					Dim parentKey As String = GetParentKey(dr)
					Dim parentNode As Infragistics.Win.UltraWinTree.UltraTreeNode = .GetNodeByKey(parentKey)
					' The first row of each group creates the root and becomes its Tag; later rows
					' of the same group reuse that node.
					If parentNode.IsNull Then
						parentNode = .Nodes.Add(parentKey, groupText)
						parentNode.Tag = dr
					End If

					' #################################################################
					' Child-Node
					' #################################################################
					Dim nodeText As String
					' E.g. Name "Bold" with NameKey "B" shows "Bold (B)"; an empty NameKey shows
					' just "Bold".
					If dr(ColnameKey2).ToString.IsNotEmpty Then
						nodeText = $"{dr(ColnameKey).ToString} ({dr(ColnameKey2).ToString})"
					Else
						nodeText = dr(ColnameKey).ToString
					End If
					' The key joins Gruppe, Name and NameKey, e.g. "Text-Bold-B"; SelectNode
					' rebuilds the same key to find the node.
					Dim childKey As String = GetChildKey(dr)
					Dim curNode As Infragistics.Win.UltraWinTree.UltraTreeNode = parentNode.Nodes.Add(childKey, nodeText)
					curNode.Tag = dr
				Next

				If .ActiveNode IsNot Nothing Then
					.ActiveNode.BringIntoView()
				End If
				' Every group ends collapsed after filling.
				.CollapseAll()
			End With
		End Sub

		''' <summary>
		''' Datenübergabe ans Control
		''' </summary>
		Private Sub SetDataValue()
			Dim btn = Infragistics.Win.UltraWinEditors.DropDownEditorButton.FromControl(_dropTree)
			Dim dropClosed As Boolean

			' A value is taken only when a SpalteCol name is set, a row is selected and its cell
			' is non-empty; otherwise the drop-down stays open.
			If _colName <> "" Then
				If Not IsNothing(DrStyle) Then
					Dim nameValue As String = CType(DrStyle(_colName), String)
					If nameValue <> "" Then
						btn.Editor.Value = nameValue
						SetNameValue()

						dropClosed = True

						If _autoApply Then
							' KarteiBL.ApplyData runs right after the value has been written.
							KarteiBL.ApplyData()
						End If
					End If
				End If
			End If

			If dropClosed Then
				btn.CloseUp()
			End If
		End Sub

		''' <summary>
		''' Datenübergabe an die Datenquelle
		''' </summary>
		Private Sub SetNameValue()
			Dim msg As String = Nothing
			' msg is filled by reference; a non-empty text is shown as info, while an empty or
			' Nothing value is ignored.
			KarteiBL.SetTableDataValue(CtlInfo, DrStyle, msg)
			If Not msg Is Nothing AndAlso msg <> "" Then
				CynoDor.Win.Dialogs.MessageBox.ShowInfo(msg)
			End If
		End Sub

		''' <summary>
		''' Den vorhandenen Dropwert selektieren
		''' </summary>
		Private Sub SelectNode()
			' Loaded fresh, with different flags than the cached table, so the stored value is
			' matched against a new query.
			Dim dt As DataTable = BL.GetDropTableValues(_dropInfo, CtlInfo.DbSpalte, True, True)

			Dim filter = $"{_dropInfo.LinkTabKeyColName} = '{Convert.ToString(BL.GetDataValue(CtlInfo)).Replace("'", "''")}'"
			Dim dv = New DataView(dt, filter, _dropInfo.LinkTabKeyColName, DataViewRowState.CurrentRows)

			' No stored match: the row cache is cleared and the tree is left as it is.
			If dv.Count = 0 Then
				_drStyle = Nothing
				Exit Sub
			End If

			Dim parentkey = GetParentKey(dv(0).Row)
			Dim childKey = GetChildKey(dv(0).Row)

			' The row can exist without a node, for instance when its Zielebene differs from the
			' dialog table; then nothing is selected.
			If _dropTree.GetNodeByKey(parentkey) Is Nothing OrElse _dropTree.GetNodeByKey(childKey) Is Nothing Then
				_drStyle = Nothing
				Exit Sub
			End If
			' Parent first, then child; each assignment goes through the setter, so the child ends
			' up active, selected and scrolled into view, with _drStyle reset to follow it.
			ActiveNode = _dropTree.GetNodeByKey(parentkey)
			ActiveNode = _dropTree.GetNodeByKey(childKey)
		End Sub

		Private Function GetChildKey(dr As DataRow) As String
			Return $"{dr(ColnameGroup).ToString}-{dr(ColnameKey).ToString}-{dr(ColnameKey2).ToString}"
		End Function
		Private Function GetParentKey(dr As DataRow) As String
			Return $"{dr(ColnameGroup).ToString}"
		End Function

#End Region

#Region "Event Handlers"

		''' <summary>
		''' Behandeln der Key-Down-Ereignisse in der TreeView
		''' </summary>
		''' <param name="sender">Objekt dieses Ereignisses</param>
		''' <param name="e">Eigenschaften dieses Ereignisses</param>
		Private Sub Treeview_KeyDown(sender As Object, e As KeyEventArgs)
			Try
				' Enter takes the active node's value; Escape closes the drop-down without
				' changes.
				If e.KeyCode = Keys.Enter Then
					SetDataValue()
				ElseIf e.KeyCode = Keys.Escape Then
					Dim drop = Infragistics.Win.UltraWinEditors.DropDownEditorButton.FromControl(_dropTree)
					drop.CloseUp()
				End If
			Catch ex As Exception
				ApplicationInfoDev.GetInfo.Message.Show(ex)
			End Try
		End Sub

		''' <summary>
		''' Übernahme des Knotenwertes nach einem Mausklick in den Knotenbereich
		''' </summary>
		''' <param name="sender">Objekt dieses Ereignisses</param>
		'''<param name="e">Eigenschaften dieses Ereignisses</param>
		Private Sub TreeView_MouseUp(sender As Object, e As MouseEventArgs)
			Try
				If _isMouseDownInNodeArea Then
					SetDataValue()
				End If
			Catch ex As Exception
				ApplicationInfoDev.GetInfo.Message.Show(ex)
			End Try
		End Sub

		''' <summary>
		''' Linkes Mausklick verfolgen
		''' </summary>
		''' <param name="sender">Objekt dieses Ereignisses</param>
		''' <param name="e">Eigenschaften dieses Ereignisses</param>
		Private Sub TreeView_MouseDown(sender As Object, e As MouseEventArgs)
			Try
				_isMouseDownInNodeArea = False
				If e.Button = MouseButtons.Left Then
					Dim element = _dropTree.UIElement.ElementFromPoint(New Point(e.X, e.Y))
					' The flag stays false when nothing was hit or when the active node is a root
					' group node.
					If element Is Nothing OrElse (_dropTree.ActiveNode IsNot Nothing AndAlso _dropTree.ActiveNode.Parent.IsNull) Then
						Exit Sub
					End If

					' Clicks on the expansion indicator only expand or collapse, so they leave the
					' flag false.
					If TypeOf element Is Infragistics.Win.UltraWinTree.ExpansionIndicatorUIElement Then
					ElseIf (TypeOf element Is Infragistics.Win.UIElement) AndAlso Not element.GetAncestor(GetType(Infragistics.Win.UltraWinTree.NodeClientAreaUIElement)) Is Nothing Then
						_isMouseDownInNodeArea = True
					End If
				End If

			Catch ex As Exception
				ApplicationInfoDev.GetInfo.Message.Show(ex)
			End Try
		End Sub

		''' <summary>
		''' Klapp-Button dieses Objektes wird im UltraEditor gezogen und DropDown-Liste wird geöffnet. Es werden alle betroffenen Felder ausgefüllt
		''' </summary>
		''' <param name="sender">Objekt dieses Ereignisses</param>
		''' <param name="e">Eigenschaften dieses Ereignisses</param>
		Private Sub Combobox_BeforeEditorButtonDropDown(sender As Object, e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles Combobox.BeforeEditorButtonDropDown
			' Read-only controls cancel every drop-down.
			If IsReadonly Then
				e.Cancel = True
				Return
			End If

			Try
				If e.Button.Key = "DropTree" Then
					' #####################################################################
					' Tabelle füllen
					' #####################################################################
					Static isDropEnabled As Boolean
					' The Static local persists per instance, so the tree is filled and sized only
					' on the first drop-down.
					If Not isDropEnabled Then
						InitDropTree()
						isDropEnabled = True

						Dim Width = Combobox.Width
						' The width is the larger of the combo box width and DropWidth, e.g. 120
						' and 200 give a 200×250 tree.
						If Width < _dropInfo.DropWidth Then
							Width = _dropInfo.DropWidth
						End If
						_dropTree.Size = New Size(Width, 250)
					End If

					' #################################################################
					' Nichts disablen
					' #################################################################
					SelectNode() 'Vorbelegung
					' SelectNode runs on every drop-down, so the tree always opens on the
					' currently stored value.
					_dropTree.Focus()
				End If
			Catch exEvaluate As EvaluateException
				' A filter type mismatch is reported with a hint, but the drop-down still opens;
				' any other error cancels it.
				Dim exNew As New EvaluateException("Bitte überprüfen Sie, ob die Datentypen der zugeordneten Tabellenspalten übereinstimmen!", exEvaluate)
				ApplicationInfoDev.GetInfo.Message.Show(exNew)
			Catch ex As Exception
				ApplicationInfoDev.GetInfo.Message.Show(ex)
				e.Cancel = True
			End Try

		End Sub

		''' <summary>
		''' Behandelt Tastatur in der Combobox
		''' </summary>
		''' <param name="sender">Objekt dieses Ereignisses</param>
		''' <param name="e">Eigenschaften dieses Ereignisses</param>
		Private Sub Combobox_KeyDown(sender As Object, e As KeyEventArgs) Handles Combobox.KeyDown
			Try
				' The Down key toggles the drop-down; the tree is Nothing when the button was
				' hidden, and then the key does nothing.
				If e.KeyCode = Keys.Down Then
					Dim brighButton = CType(Combobox.ButtonsRight("DropTree"), Infragistics.Win.UltraWinEditors.DropDownEditorButton) 'Explorer-Style
					If brighButton Is Nothing OrElse _dropTree Is Nothing Then
						Exit Sub
					End If

					If Not _dropTree.IsInitialized Then
						InitDropTree()
					End If
					If Not brighButton.IsDroppedDown Then
						' #################################################################
						' Filtern des Steuerelementes
						' #################################################################
						Dim dv As New DataView(DtStyles)
						' Preselects the node for the row whose SpalteCol value equals the
						' displayed text, using that row's KeyColName value as the node key.
						dv.RowFilter = _colName & "=" & Tools.HQ(Combobox.Text)
						If dv.Count > 0 Then
							_dropTree.SelectNode(CStr(dv(0)(_keyColName)))
						End If

						brighButton.DropDown()
					Else
						' #####################################################################
						' UltraEdit gezogen?
						' #####################################################################
						brighButton.CloseUp()
					End If
				End If

			Catch ex As Exception
				ApplicationInfoDev.GetInfo.Message.Show(ex)
			End Try

		End Sub


#End Region

	End Class

End Namespace
