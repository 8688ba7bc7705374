' Edits one database column of a labeled form through an Infragistics text editor, with an
' optional dropdown list box whose entries come from the business layer. The constructor applies
' the read-only, "DropList", alignment and dropdown size settings. InitializeData then loads the
' stored value and runs again when KarteiBL signals a refresh for this control's id. Opening the
' dropdown refills the list, and picking an entry copies it into the editor and closes the
' dropdown. Leaving edit mode writes the text through KarteiBL.SetDataValue and shows the log it
' returns. Button clicks, text changes and list selection are re-raised so the host form can
' react.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports System.ComponentModel
Imports CynoDor.Exceptions
Imports CynoDor.Extensions
Imports CynoDor.Shared.Tools
Imports CynoDor.Contracts.Developer

Namespace Controls
  ''' <summary>
  ''' Ein Kontrollelement mit
  ''' UltraTextEditor.Multiline = True
  ''' mit Button und Auswahlliste
  ''' </summary>
  Friend Class BrowseBox
    Inherits BaseLabeled
    Implements IDeveloperDataControl

    'Minimale Sichtbare Zeilenanzahl
    Private Const AnzZeilen As Integer = 8
    ''' <summary>
    ''' Set only for the "DropList" attribute; it makes the editor read-only so values come from the
    ''' list, and it makes InitializeData fill the list before loading the value.
    ''' </summary>
    Private _dropList As Boolean = False
    ''' <summary>
    ''' Dropdown list height computed in InitializeControl from AnzZeilen rows.
    ''' </summary>
    Private _height As Integer
    Private _dropDownWidth As Integer
    ''' <summary>
    ''' Text colour for the owner-drawn list items, taken from the choice box font style.
    ''' </summary>
    Private _foreColor As Color
#Region "Events"

    'Updates
    Friend Event Lst1ValuesAdded()
    Friend Event Txt1TextChanged()
    Friend Event Txt1ButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
    ''' <summary>
    ''' Passed ByRef so a subscriber can set it to True and suppress the default copy of the
    ''' selected entry into the editor.
    ''' </summary>
    Friend Event Lst1SelectedIndexChanged(ByRef handled As Boolean)

#End Region

#Region "Initalize"

    Public Sub New()
      InitializeComponent()
    End Sub

    ''' <summary>
    ''' Any failure while building the control is wrapped in a DeveloperException that carries
    ''' CtlInfo.
    ''' </summary>
    Friend Sub New(ByVal ctrlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
      MyBase.New(ctrlInfo, karteiBL)
      Try
        InitializeComponent()
        InitializeControl()
      Catch ex As Exception
        Throw New Fehler.DeveloperException(CtlInfo, ex)
      End Try
    End Sub
    Private Sub InitializeControl()
      'Stile setzen
      If IsBaseReadonly() Then
        TxtBox.ReadOnly = True
        TxtBox.Appearance.BackColor = GetBgColor(True)
        TxtBox.ButtonsRight.Item(0).Visible = False
      End If
      Dim attribut As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.fiAttribut)
      If Not attribut Is Nothing Then
        ' With "DropList" the editor is read-only but gets the non-read-only background colour, so
        ' it still looks editable.
        Select Case attribut
          Case "DropList"
            _dropList = True
            TxtBox.ReadOnly = True
            TxtBox.Appearance.BackColor = GetBgColor(False)
        End Select
      End If
      TxtBox.DisplayStyle = GetDisplayStyle()
      Dim stl As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.cmChoiceBox)

      TxtBox.Appearance.ForeColor = stl.ForeColor
      ' Columns of the four numeric data types are right-aligned; all others are left-aligned.
      Select Case KarteiBL.DataGIS.Table(KarteiBL.DlgInfo.Tabelle).Column(CtlInfo.DbSpalte).DataTyp
        Case eDataTyp.Integer, _
             eDataTyp.Long, _
             eDataTyp.Double, _
             eDataTyp.Decimal
          TxtBox.Appearance.TextHAlign = HAlign.Right
        Case Else
          TxtBox.Appearance.TextHAlign = HAlign.Left
      End Select
      ' Item height is raised to the font height plus 2 only when it is below the font height.
      If LstBox.ItemHeight < stl.Font.Height Then
        LstBox.ItemHeight = stl.Font.Height + 2
      End If
      ' Example: ItemHeight 16 and vertical margin 6 give 8 * 16 + 6 - 2 = 132 pixels.
      _height = AnzZeilen * LstBox.ItemHeight + LstBox.Margin.Vertical - 2
      Dim pm As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.fiZusatzinfo)
      Dim pixel As Integer
      ' Zusatzinfo is read as a count of column spacing units, so 3 with SpaltenAbstand 20 gives
      ' 60 pixels; a non-integer, zero or negative value falls back to the editor's current width.
      If Regexp.IsInteger(pm) Then
        pixel = Integer.Parse(pm)
      Else
        pixel = 0
      End If
      If pixel > 0 Then
        pixel = KarteiBL.DlgInfo.SpaltenAbstand * pixel
      Else
        pixel = TxtBox.Width
      End If
      _dropDownWidth = pixel
      _foreColor = stl.ForeColor

    End Sub

    Private Sub InitializeData() Implements IDeveloperDataControl.InitializeData
      Try
        If _dropList Then
          AddValues()
        End If
        Dim value As String = CType(BL.GetDataValue(CtlInfo), String)
        TxtBox.Text = value
        If Me._dropList Then
          ' If the editor reads back empty although the stored value is not, the first list entry
          ' containing that value is shown instead.
          If TxtBox.Text = Nothing AndAlso value <> "" Then
            TxtBox.Text = GetItemValue(value)
          End If
        End If
      Catch ex As Exception
        Throw New Fehler.DeveloperException(CtlInfo, ex)
      End Try
    End Sub
    ''' <summary>
    ''' Entries that are null or turn into an empty string are skipped, and dates are shown as short
    ''' date strings. Errors are shown, not thrown, and the Finally block restores the cursor, ends
    ''' the list update and raises Lst1ValuesAdded even after a failure.
    ''' </summary>
    Private Sub AddValues()
      Dim value As Object, txt As String
      Dim values As ArrayList

      Try
        Me.Cursor = Cursors.WaitCursor
        'ListBox Updaten
        LstBox.BeginUpdate()
        LstBox.Items.Clear()
        values = BL.GetBrowseBoxValues(CtlInfo)
        If values.IsNotNull Then
          For Each value In values
            If value Is Nothing Then
              txt = ""
            Else
              If TypeOf value Is DateTime Then
                txt = CType(value, DateTime).ToShortDateString
              Else
                txt = value.ToString
              End If
            End If
            If txt <> "" Then
              LstBox.Items.Add(txt)
            End If
          Next value

        End If
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      Finally
        Me.Cursor = Cursors.Default
        LstBox.EndUpdate()
        RaiseEvent Lst1ValuesAdded()
      End Try


    End Sub
    ''' <summary>
    ''' Substring match, not equality: the first entry containing pText wins, so "12" also matches
    ''' "112". Returns "" when no entry matches.
    ''' </summary>
    Private Function GetItemValue(pText As String) As String
      Dim i As Integer
      For i = 0 To LstBox.Items.Count - 1
        If CStr(LstBox.Items.Item(i)).Contains(pText) Then
          Return CStr(LstBox.Items.Item(i))
        End If
      Next i
      Return ""
    End Function
    Friend Sub ResetData()
      TxtBox.Text = ""
    End Sub
    Private Sub IDeveloperDataControl_ResetData() Implements IDeveloperDataControl.ResetData
      ResetData()
    End Sub

#End Region

#Region "Ultra Events"

    ''' <summary>
    ''' Refilling the list can overwrite the editor text, so the text is saved first and put back in
    ''' Finally. Only an exact match is preselected.
    ''' </summary>
    Private Sub Txt1BeforeEditorButtonDropDown(ByVal sender As Object, ByVal e As BeforeEditorButtonDropDownEventArgs) Handles TxtBox.BeforeEditorButtonDropDown
      'Aufbau der Listbox
      'Da Text überschrieben wird, text vorher aufsichern
      Dim txt As String
      txt = ""
      Try
        txt = TxtBox.Text
        'Listbox Anzeigen
        AddValues()
        LstBox.Height = _height
        LstBox.Width = _dropDownWidth
        If LstBox.Items.Contains(txt) Then
          LstBox.SelectedItem = txt
        End If
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      Finally
        TxtBox.Text = txt
      End Try
    End Sub
    Private Sub Txt1BeforeExitEditMode(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs) Handles TxtBox.BeforeExitEditMode
      Try
        Dim log As String = Nothing
        ' SetDataValue returns the text to display and may fill log with a message for the user.
        Dim newText As String = KarteiBL.SetDataValue(CtlInfo, TxtBox.Text, log)
        TxtBox.Text = newText
        If log IsNot Nothing AndAlso log <> "" Then
          Dim t1 As String = CtlInfo.Text1
          If t1 = "" Then t1 = CtlInfo.Text2
          ' In the log the column name is replaced by its caption, e.g. column "NR" with Text1
          ' "Kunde" becomes "Kunde (NR)"; Text2 is used when Text1 is empty.
          If t1 <> "" Then log = log.Replace(CtlInfo.DbSpalte, t1 & " (" & CtlInfo.DbSpalte & ")")
          CynoDor.Win.Dialogs.MessageBox.ShowInfo(log)
        End If

        'Im Wertetabelle ist der Wert vorhanden ?
        If TxtBox.Text = Nothing AndAlso newText <> "" Then
          TxtBox.Text = GetItemValue(newText)
        End If
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      End Try
    End Sub
    Private Sub Lst1DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LstBox.DrawItem
      'Marker setzen und aktuellen Text markieren
      Try
        ' Index is -1 when there is no item to draw.
        If e.Index = -1 Then Exit Sub
        e.DrawBackground()
        Using textBrush As New SolidBrush(_foreColor)
        ' The selected item is drawn in the system highlight text colour over the highlighted
        ' background; other items use _foreColor.
        If e.Index = LstBox.SelectedIndex Then
          textBrush.Color = SystemColors.HighlightText
        Else
          textBrush.Color = _foreColor
        End If
        e.Graphics.DrawString(CStr(LstBox.Items(e.Index)), e.Font, textBrush, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
        End Using
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      End Try
    End Sub
    Private Sub Txt1EditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles TxtBox.EditorButtonClick
      Try
        RaiseEvent Txt1ButtonClick(sender, e)
        Exit Sub

      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      End Try
    End Sub
    Private Sub UteTxt1TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtBox.TextChanged
      Try
        RaiseEvent Txt1TextChanged()
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      End Try
    End Sub
    Private Sub UteLst1SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LstBox.SelectedIndexChanged
      Try
        ' Selection changes while the list is hidden are ignored, so only a visible pick updates
        ' the editor.
        If LstBox.Visible = False Then Exit Sub
        Dim handled As Boolean = False
        RaiseEvent Lst1SelectedIndexChanged(handled)
        If handled = False Then
          If Not (LstBox.SelectedItem Is Nothing) Then
            TxtBox.Text = LstBox.SelectedItem.ToString
          End If
        End If

        ' The dropdown is closed whether or not a subscriber handled the selection.
        TxtBox.CloseEditorButtonDropDowns()
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      End Try
    End Sub
    Private Sub Lst1MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LstBox.MouseMove
      Try
        Dim value As String
        'Tooltip im Listfeld setzen
        value = GetListBoxToolTip(LstBox, e.X, e.Y)
        ToolTip1.SetToolTip(LstBox, value)
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      End Try
    End Sub
    ''' <summary>
    ''' Reloads only when the refresh targets this control's id.
    ''' </summary>
    Private Sub RefreshData(ByVal ctlID As Long) Handles KarteiBL.RefreshData
      Try
        If CtlInfo.Id = ctlID Then InitializeData()
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
      End Try
    End Sub
#End Region

#Region "Methoden"
    ''' <summary>
    ''' Raised by the base class; it toggles editing, matches the background to the new state and
    ''' hides the dropdown button while read-only.
    ''' </summary>
    Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
      TxtBox.ReadOnly = value
      TxtBox.BackColor = GetBgColor(TxtBox.ReadOnly)
      DropDownButton.Visible = Not value
    End Sub
    ''' <summary>
    ''' Returns the item text under the mouse only when its measured size exceeds the list width or
    ''' the item height, so a tooltip appears just for clipped entries; an empty list gives "". The
    ''' Graphics object is disposed in Finally.
    ''' </summary>
    Private Function GetListBoxToolTip(ByVal lst As ListBox, ByVal x As Integer, ByVal y As Integer) As String
      Dim txt As String, fnt As Font, g As Graphics, count As Integer
      Dim txtSize As SizeF
      g = CreateGraphics()
      Try
      count = lst.Items.Count
      If count = 0 Then
        Return ""
      End If
      fnt = lst.Font
      count = ListBoxIndexMousePosition(lst, x, y)
      txt = lst.GetItemText(lst.Items.Item(count))
      txtSize = g.MeasureString(txt, fnt)
      If CInt(txtSize.Width) > lst.Width OrElse CInt(txtSize.Height) > lst.ItemHeight Then
        Return txt
      End If
      Return ""
      Finally
        g.Dispose()
      End Try

    End Function
    ''' <summary>
    ''' Maps a mouse position to an item index. Example: y 40, rectangle top 0, margins 3 and 3,
    ''' ItemHeight 16 and TopIndex 5 give (34 \ 16) + 5 = 7. A point outside the rectangle or an
    ''' index out of range returns 0, and an exception returns -1.
    ''' </summary>
    Private Function ListBoxIndexMousePosition(ByVal lst As ListBox, ByVal x As Integer, ByVal y As Integer) As Integer
      Dim pt As Point
      Dim rec As Rectangle
      Dim idx As Integer
      Try
        pt = New Point(x, y)
        rec = New Rectangle(lst.Location, lst.Size)
        If pt.X > rec.Left AndAlso pt.X < rec.Right AndAlso _
           pt.Y > rec.Top AndAlso pt.Y < rec.Bottom Then
          Dim i As Integer = pt.Y - rec.Top - lst.Margin.Top - lst.Margin.Bottom
          idx = (i \ lst.ItemHeight) + lst.TopIndex
          If idx >= 0 AndAlso idx <= lst.Items.Count - 1 Then
            Return idx
          End If
        End If
      Catch ex As Exception
        ApplicationInfoDev.GetInfo.Message.Show(ex)
        Return -1
      End Try
      Return 0
    End Function
#End Region

  End Class
End Namespace
