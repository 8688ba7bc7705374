' Shows a read-only combo box whose drop-down is a tree of styles from the application's style
' table (AppName plus "_Styles"), grouped by the Gruppe column. Construction rewrites the
' control's function string to point at that table and builds the drop-table info. It then checks
' the required columns and loads the style rows once into a cached table, but the tree is only
' filled on the first drop-down. Opening the drop-down activates the node for the current data
' value. Choosing a node with Enter or a mouse click writes its value column into the editor,
' passes the row to KarteiBL and, if enabled, applies the data.
Imports System.ComponentModel
Imports CynoDor.Contracts.Developer
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Project.ManagementData.Config.GcfStyleInfo
Imports StringExtensions

Namespace Win.Controls

  ''' <summary>
  ''' stellt den StyleBox-Control als TreeView-Dropdown-ComboBox dar
  ''' </summary>
  ''' 
  ''' <remarks>Spalten in der Style-DropdownTabelle:
  ''' 1. Spalte: Layer
  ''' 2. Spalte: Styles-Name
  ''' 3. Spalte: Styles-Begriff
  ''' 4. Spalte: Karteia bzw. Layer auf die er angewendet werden soll (wichtig für das Suchen nach Style zu einem bestimmten Layer
  ''' 5. Spalte: die zum String gehörende Spalte
  ''' 
  ''' Der Name der zuhörigen Style-Datenbanktabelle ergibt sich: [App].Name & "_Styles"</remarks>
  ''' 
  Friend Class StyleBox
    Implements IDeveloperDataControl

#Region "private fields"
    ''' <summary>
    ''' Set on mouse-down only when the press lands on a node's client area; MouseUp chooses a style
    ''' only when it is True, so clicks on expansion indicators or empty space pick nothing.
    ''' </summary>
    Private _isMouseDownInNodeArea As Boolean
    ''' <summary>
    ''' Hosted by the "DropTree" button and created only when that button stays visible, so it is
    ''' Nothing for a base-readonly control; the paths that reach it are guarded by IsReadonly,
    ''' which includes that case.
    ''' </summary>
    Private _dropTree As TreeBox.UltraExplorerTree

    ''' <summary>
    ''' Style column whose content becomes the editor value, read from the Value item after the
    ''' function string has been rewritten.
    ''' </summary>
    Private _colName As String
    ''' <summary>
    ''' Column whose value Combobox_KeyDown passes to the tree to select the node for the shown
    ''' text.
    ''' </summary>
    Private _keyColName As String
    ''' <summary>
    ''' Stays False unless the function string has a non-empty AutoApply item; when True, a chosen
    ''' style is applied at once through KarteiBL.ApplyData.
    ''' </summary>
    Private _autoApply As Boolean
    Private _dropInfo As KarteiBL.DropTableInfo
    ''' <summary>
    ''' A style row is shown only when this column matches the table of the current dialog.
    ''' </summary>
    Private Const ColnameTargetTable As String = "Zielebene"
    Private Const ColnameGroup As String = "Gruppe" 'Name der Spalte. die in der DropTabel für die ParentNodes steht
    Private Const ColnameKey As String = "Name" 'Name der Spalte in Dropdown-Tabelle, die für den ersten ChildNode steht
    Private Const ColnameKey2 As String = "NameKey" 'optionaler Zusatztext für den ersten ChildNode in Klammern
    Private Const ColnameKeycol As String = "NameSpalte"

    ''' <summary>
    ''' Backing field of DtStyles; once loaded it is never reloaded by this class.
    ''' </summary>
    Private _dtStyles As DataTable
    ''' <summary>
    ''' Cached row of the active node; the ActiveNode setter clears it so that DrStyle re-reads the
    ''' node's tag.
    ''' </summary>
    Private _drStyle As DataRow
    Private _drData As DataRow
    ''' <summary>
    ''' True for a base-readonly control, for a ContentTable item naming another table, or for any
    ''' input mask; it blocks both the drop-down and the Down key.
    ''' </summary>
    Private Property IsReadonly As Boolean

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Initialisiert das Objekt
    ''' </summary>
    ''' 
    ''' <param name="ctlInfo">Die Steuerelement-Konfigurationsinfo</param>
    ''' <param name="karteiBL">Die BL-Klasse</param>
    ''' 
    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
      ' InitializeControl must run before InitializeData, which needs _dropInfo and the style
      ' table; any failure, including a missing style column, is rethrown as DeveloperException
      ' carrying CtlInfo.
      MyBase.New(ctlInfo, karteiBL)
      Try
        InitializeComponent()
        InitializeControl()
        InitializeData()
      Catch ex As Exception
        Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
      End Try
    End Sub
    ''' <summary>
    ''' Builds only the designer components, without configuration or data.
    ''' </summary>
    Public Sub New()
      InitializeComponent()
    End Sub

#End Region

#Region "IDeveloperDataControl implementation"

    ''' <summary>
    ''' Initialisiert die Daten im Control
    ''' </summary>
    Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
      Try
        ' The stored key is looked up in the style key column, and the Value column of the first
        ' match becomes the shown value; without a match the box keeps its text.
        Dim valueColName As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Value)

        'der aktuelle Key holen
        Dim filter = String.Format("{0} = '{1}'", _dropInfo.LinkTabKeyColName, Convert.ToString(BL.GetDataValue(CtlInfo)).Replace("'", "''"))
        ' Single quotes in the data value were doubled so the filter expression stays valid, e.g.
        ' a'b becomes 'a''b'.
        Dim dv = New DataView(DtStyles, filter, _dropInfo.LinkTabKeyColName, DataViewRowState.CurrentRows)

        If dv.Count > 0 Then
          Combobox.Value = dv(0).Item(valueColName)
        End If

      Catch ex As Exception
        Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
      End Try
    End Sub
    ''' <summary>
    ''' Clears only the text; the cached style table and the tree stay as they are.
    ''' </summary>
    Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
      Combobox.Text = ""
    End Sub
#End Region


#Region "Properties"

    ''' <summary>
    ''' The setter activates the node, clears other selections, selects it and scrolls it into view,
    ''' then drops the cached row so the next DrStyle read takes this node's tag.
    ''' </summary>
    Private Property ActiveNode As Infragistics.Win.UltraWinTree.UltraTreeNode
      Get
        Return _dropTree.ActiveNode
      End Get
      Set(value As Infragistics.Win.UltraWinTree.UltraTreeNode)
        _dropTree.ActiveNode = value
        _dropTree.SelectedNodes.Clear()
        _dropTree.ActiveNode.Selected = True
        _dropTree.ActiveNode.BringIntoView()

        _drStyle = Nothing
      End Set
    End Property

    ''' <summary>
    ''' Loaded on first access with the DbSpalte present at that moment; InitializeControl first
    ''' touches it in CheckColumn, before DbSpalte may be filled from the style rows.
    ''' </summary>
    Private ReadOnly Property DtStyles As DataTable
      Get
        If IsNothing(_dtStyles) Then
          _dtStyles = BL.GetDropTableValues(_dropInfo, CtlInfo.DbSpalte, False, True)
        End If
        Return _dtStyles
      End Get
    End Property

    ''' <summary>
    ''' Returns the DataRow tagged on the active node, refreshing the cache when it no longer
    ''' matches, or Nothing without an active node; parent nodes also carry a row, the first style
    ''' row of their group.
    ''' </summary>
    Private ReadOnly Property DrStyle As DataRow
      Get
        If IsNothing(_drStyle) OrElse _drStyle IsNot ActiveNode?.Tag Then
          _drStyle = TryCast(ActiveNode?.Tag, DataRow)
        End If
        Return _drStyle
      End Get
    End Property

    ''' <summary>
    ''' Reads row 0 of the background table for the current selection once; an empty table makes
    ''' Rows(0) throw.
    ''' </summary>
    Private ReadOnly Property DrData As DataRow
      Get
        If IsNothing(_drData) Then
          Dim dt As DataTable = KarteiBL.GetBackgroundDataTable(KarteiBL.GetSelectionNameCurrent)
          _drData = dt.Rows(0)
        End If
        Return _drData
      End Get
    End Property

    Private ReadOnly Property StyleTablename As String
      Get
        Return String.Format("{0}_Styles", KarteiBL.Gcf.AppName)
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
    ''' <summary>
    ''' The space before the semicolon belongs to the text, and CtlFunctionOriginal removes only
    ''' exact matches, so these segments must stay identical character for character.
    ''' </summary>
    Private ReadOnly Property CtlFunktionValue As String
      Get
        Return $"Value={ColnameKey} ;"
      End Get
    End Property

    Private ReadOnly Property CtlFunktionAutoApply As String
      Get
        Return $"AutoApply=True;"
      End Get
    End Property

    ''' <summary>
    ''' Strips the five generated segments from the current function string so that CtlFunktion does
    ''' not add them a second time.
    ''' </summary>
    Private ReadOnly Property CtlFunctionOriginal As String
      Get
        Return CtlInfo.Funktion.Replace(CtlFunktionTable, "").Replace(CtlFunktionValues, "").Replace(CtlFunktionKeyCol, "").Replace(CtlFunktionValue, "").Replace(CtlFunktionAutoApply, "")
      End Get
    End Property

    ''' <summary>
    ''' Generated segments come first, then what remains of the configured string, e.g. with AppName
    ''' "App" the rest "Mask=x;" becomes "Table=App_Styles;Values=Gruppe,Name;KeyCol=Name;Value=Name
    ''' ;AutoApply=True;Mask=x;".
    ''' </summary>
    Private ReadOnly Property CtlFunktion As String
      Get
        Return CtlFunktionTable & CtlFunktionValues & CtlFunktionKeyCol & CtlFunktionValue & CtlFunktionAutoApply & CtlFunctionOriginal
      End Get
    End Property

#End Region
    Private Sub InitializeControl()
      Dim contentTable As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ContentTable)
      ' An empty ContentTable item counts as matching the style table; And evaluates both
      ' comparisons.
      IsReadonly = IsBaseReadonly() OrElse (contentTable <> "" And contentTable <> StyleTablename) OrElse CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.InputMask) <> ""

      'Ermittle Styles aus der Dropdowntabelle und trage sie in einem Treeview als Knoten ein
      CtlInfo.Funktion = CtlFunktion

      ' The function string is rewritten before the drop info is built from CtlInfo; afterwards
      ' the link settings are forced to the style table, with Name as both key and shown value.
      _dropInfo = BL.GetDropTableInfo(CtlInfo)

      With _dropInfo
        .LinkTabName = StyleTablename
        .LinkTabColumns = New List(Of GcfDialogInfo.Column)
        .LinkTabVisibleValue = ColnameKey
        .LinkTabKeyColName = ColnameKey
      End With

      ' The first check loads DtStyles; a missing column throws, and the constructor wraps the
      ' error.
      CheckColumn(ColnameGroup, StyleTablename)
      CheckColumn(ColnameKey, StyleTablename)
      CheckColumn(ColnameKey2, StyleTablename)
      CheckColumn(ColnameKeycol, StyleTablename)
      CheckColumn(ColnameTargetTable, StyleTablename)

      Dim _dbSpalte As String = String.Empty
      ' Without an explicit DbSpalte, the NameSpalte of the first style row is used; an empty
      ' style table leaves it empty.
      If DtStyles.Rows.Count > 0 Then
        _dbSpalte = CynoDor.Data.DataTools.GetTrimmedRecValueS(DtStyles.Rows(0), ColnameKeycol)
      End If

      If String.IsNullOrEmpty(CtlInfo.DbSpalte) Then
        CtlInfo.DbSpalte = _dbSpalte
      End If

      Dim autoApplyFnktVal = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.AutoApply)
      If autoApplyFnktVal <> "" Then
        ' CBool throws on text that is neither a Boolean nor a number.
        _autoApply = CBool(autoApplyFnktVal)
      End If

      Dim dropButton = DirectCast(Combobox.ButtonsRight("DropTree"), Infragistics.Win.UltraWinEditors.DropDownEditorButton)

      ' Text is never typed in; the value changes only through the tree or ResetData.
      Combobox.ReadOnly = True
      If IsBaseReadonly() Then
        Combobox.BackColor = GetBgColor(True)
      Else
        Combobox.BackColor = SystemColors.ControlLightLight
      End If

      Combobox.DisplayStyle = GetDisplayStyle()
      _colName = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Value)
      _keyColName = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.KeyCol)

      If IsBaseReadonly() Then
        dropButton.Visible = False
      End If
      If dropButton.Visible Then

        ' Stays hidden until the drop-down button shows it.
        _dropTree = New TreeBox.UltraExplorerTree With {.Visible = False}

        Dim devFontStyle = GetDevFontStyle(DeveloperFontStyleType.BOX)
        _dropTree.Font = devFontStyle.Font
        _dropTree.Appearance.ForeColor = devFontStyle.ForeColor

        AddHandler _dropTree.MouseUp, AddressOf TreeView_MouseUp
        AddHandler _dropTree.MouseDown, AddressOf TreeView_MouseDown
        AddHandler _dropTree.KeyDown, AddressOf Treeview_KeyDown

        dropButton.Control = _dropTree
      End If
    End Sub

    Private Sub CheckColumn(colName As String, tableName As String)
      If Not DtStyles.Columns.Contains(colName) Then
        Throw New Exception($"Spalte {colName.Highlight} in Tabelle {tableName.Highlight} nicht gefunden!")
      End If
    End Sub

    ''' <summary>
    ''' selektiert die Nodes auf Basis der Dropdown-Tabelle
    ''' </summary>
    Private Sub InitDropTree()

      With _dropTree
        Dim key As String
        Dim nodeName As String

        ' Each group gets one parent node keyed by its name and tagged with its first row, and
        ' each row adds a child, e.g. Gruppe "Lines", Name "Red", NameKey "A" give parent key
        ' "Lines", child key "Lines-Red-A" and text "Red (A)"; with an empty NameKey the text is
        ' "Red" and the key "Lines-Red-".
        For Each dr As DataRow In DtStyles.Rows
          If Not KarteiBL.GetDialogInfo.Tabelle.IsEqual(dr(ColnameTargetTable).ToString) Then Continue For

          'Parent Node
          Dim groupName = dr(ColnameGroup).ToString
          key = GetParentKey(dr)
          Dim parentnode As Infragistics.Win.UltraWinTree.UltraTreeNode = .GetNodeByKey(key)

          If parentnode.IsNull Then
            parentnode = .Nodes.Add(key, groupName)
            parentnode.Tag = dr
          End If

          'First Node
          If dr(ColnameKey2).ToString.IsNotEmpty Then
            nodeName = $"{dr(ColnameKey).ToString} ({dr(ColnameKey2).ToString})"
          Else
            nodeName = dr(ColnameKey).ToString
          End If

          key = GetChildKey(dr)

          Dim styleNode = parentnode.Nodes.Add(key, nodeName)
          styleNode.Tag = dr
        Next

        ' The tree is left collapsed; SelectNode later activates and scrolls to the current style.
        .ActiveNode?.BringIntoView()
        .CollapseAll()

      End With
    End Sub

    ''' <summary>
    ''' Takes the _colName value from the active node's row, sets it in the editor, passes the row
    ''' on and applies the data when _autoApply is set; the drop-down closes only when such a
    ''' non-empty value was written, otherwise it stays open.
    ''' </summary>
    Private Sub SetDataValue()
      Dim drButton = Infragistics.Win.UltraWinEditors.DropDownEditorButton.FromControl(_dropTree)

      Dim close As Boolean
      If _colName <> "" AndAlso Not IsNothing(DrStyle) Then
        Dim value As String = DrStyle(_colName)
        If value <> "" Then
          drButton.Editor.Value = value
          SetNameValue()

          close = True

          If _autoApply Then
            KarteiBL.ApplyData()
          End If
        End If
      End If

      If close Then drButton.CloseUp()
    End Sub

    Private Sub SetNameValue()
      Dim message As String = Nothing
      ' SetTableDataValue may return a message by reference; a non-empty one is shown as info.
      KarteiBL.SetTableDataValue(CtlInfo, DrStyle, message)
      If Not IsNothing(message) AndAlso message <> "" Then
        CynoDor.Win.Dialogs.MessageBox.ShowInfo(message)
      End If
    End Sub

    ''' <summary>
    ''' Selektiert einen Style von den vorhandenen
    ''' </summary>
    Private Sub SelectNode()
      'der aktuelle Key holen
      Dim dt As DataTable = BL.GetDropTableValues(_dropInfo, CtlInfo.DbSpalte, True, True)

      ' Searches a freshly fetched drop table, not the cached DtStyles, for the row whose key
      ' equals the current data value.
      Dim filter = String.Format("{0} = '{1}'", _dropInfo.LinkTabKeyColName, Convert.ToString(BL.GetDataValue(CtlInfo)).Replace("'", "''"))

      Dim dv = New DataView(dt, filter, _dropInfo.LinkTabKeyColName, DataViewRowState.CurrentRows)

      ' With no match, or when either node is missing from the tree, the active node stays
      ' unchanged.
      If dv.Count = 0 Then
        Exit Sub
      End If
      Dim parentKey = GetParentKey(dv(0).Row)
      Dim childKey = GetChildKey(dv(0).Row)
      If _dropTree.GetNodeByKey(parentKey) Is Nothing OrElse _dropTree.GetNodeByKey(childKey) Is Nothing Then
        Exit Sub
      End If
      ' The parent is activated before the child, each through the ActiveNode setter.
      ActiveNode = _dropTree.GetNodeByKey(parentKey)
      ActiveNode = _dropTree.GetNodeByKey(childKey)
    End Sub
    ''' <summary>
    ''' Must build keys exactly as InitDropTree does, or SelectNode finds no node.
    ''' </summary>
    Private Function GetChildKey(dr As DataRow) As String
      Return $"{dr(ColnameGroup).ToString}-{dr(ColnameKey).ToString}-{dr(ColnameKey2).ToString}"
    End Function
    Private Function GetParentKey(dr As DataRow) As String
      Return $"{dr(ColnameGroup).ToString}"
    End Function

    ''' <summary>
    ''' Enter chooses the active node's style; Escape closes without choosing.
    ''' </summary>
    Private Sub Treeview_KeyDown(sender As Object, e As KeyEventArgs)
      Try
        If e.KeyCode = Keys.Enter Then
          SetDataValue()

          'ESC
        ElseIf e.KeyCode = Keys.Escape Then
          Dim drb = Infragistics.Win.UltraWinEditors.DropDownEditorButton.FromControl(_dropTree)
          drb.CloseUp()
        End If

      Catch ex As Exception
        Info.Message.Show(ex)
      End Try

    End Sub
    Private Sub TreeView_MouseUp(sender As Object, e As MouseEventArgs)
      Try

        If _isMouseDownInNodeArea Then
          SetDataValue()
        End If

      Catch ex As Exception
        Info.Message.Show(ex)
      End Try
    End Sub

    Private Sub TreeView_MouseDown(sender As Object, e As MouseEventArgs)
      Try

        _isMouseDownInNodeArea = False

        If e.Button = MouseButtons.Left Then
          Dim pt As Point = New Point(e.X, e.Y)
          Dim element As Infragistics.Win.UIElement = _dropTree.UIElement.ElementFromPoint(pt)
          If element IsNot Nothing Then
            ' This tests the node that was active before the click, which must be absent or a
            ' child node.
            If _dropTree.ActiveNode Is Nothing OrElse Not _dropTree.ActiveNode.Parent.IsNull Then
              If Not TypeOf element Is Infragistics.Win.UltraWinTree.ExpansionIndicatorUIElement AndAlso element.GetAncestor(GetType(Infragistics.Win.UltraWinTree.NodeClientAreaUIElement)) IsNot Nothing Then
                _isMouseDownInNodeArea = True
              End If
            End If
          End If
        End If
      Catch ex As Exception
        Info.Message.Show(ex)
      End Try
    End Sub

    Private Sub Combobox_BeforeEditorButtonDropDown(sender As Object, e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles Combobox.BeforeEditorButtonDropDown
      If IsReadonly Then
        e.Cancel = True
        Exit Sub
      End If

      Try
        If e.Button.Key = "DropTree" Then


          ' A Static local in an instance method keeps one flag per instance, so the tree is
          ' filled and sized once; the width is the larger of the combo width and DropWidth, e.g.
          ' 120 and 200 give 200 x 250.
          Static _initDone As Boolean
          If Not _initDone Then
            InitDropTree()
            _initDone = True
            Dim width As Integer = Combobox.Width
            If width < _dropInfo.DropWidth Then width = _dropInfo.DropWidth
            _dropTree.Size = New System.Drawing.Size(width, 250)
          End If

          SelectNode()
          _dropTree.Focus()

        End If

      Catch ex0 As EvaluateException
        ' A filter type mismatch is shown with a hint about column data types; unlike other
        ' errors, it does not cancel the drop-down.
        Dim ex = New EvaluateException("Bitte überprüfen Sie, ob die Datentypen der zugeordneten Tabellenspalten übereinstimmen!", ex0)
        Info.Message.Show(ex)

      Catch ex As Exception
        Info.Message.Show(ex)
        e.Cancel = True

      End Try
    End Sub

    Private Sub Combobox_KeyDown(sender As Object, e As KeyEventArgs) Handles Combobox.KeyDown
      Try

        ' Down toggles the drop-down of an editable box.
        If e.KeyCode = Keys.Down AndAlso Not IsReadonly Then

          Dim btn = DirectCast(Combobox.ButtonsRight("DropTree"), Infragistics.Win.UltraWinEditors.DropDownEditorButton)
          If btn Is Nothing Then Exit Sub

          ' Fills the tree without regard to the _initDone flag of the drop-down handler.
          If Not _dropTree.IsInitialized Then
            InitDropTree()
          End If

          If Not btn.IsDroppedDown Then
            Dim dvStyles As New DataView(DtStyles)
            With dvStyles
              ' Before opening, the row whose _colName equals the shown text selects its node by
              ' the _keyColName value.
              .RowFilter = _colName & "=" & HQ(Combobox.Text)

              'Set Node active
              If .Count > 0 Then
                _dropTree.SelectNode(.Item(0).Item(_keyColName))
              End If

            End With
            btn.DropDown()

          Else

            btn.CloseUp()

          End If
        End If

      Catch ex As Exception
        Info.Message.Show(ex)
      End Try
    End Sub

  End Class

End Namespace
