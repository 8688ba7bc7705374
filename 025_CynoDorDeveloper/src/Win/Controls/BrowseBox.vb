' Implements a labeled text box with a drop-down list for one database column of a dialog,
' configured from the control info and the dialog's business layer. The constructor reads the
' configuration, InitializeData loads the stored value, and the list is refilled from BL each time
' the drop-down opens. A choice from the list is copied into the text box, and leaving edit mode
' writes the text back through KarteiBL.SetDataValue. In "DropList" mode the text can only be
' picked from the list, and the stored value is matched against the list entries for display.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data
Imports CynoDor.Fehler
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared
Imports CynoDor.Shared.Tools
Imports CynoDor.Win.Dialogs
Imports CynoDor.Win.Dialogs.SubControls
Imports Infragistics.Win

Namespace Win.Controls
Partial Friend Class BrowseBox
    Inherits BaseLabeled
    Implements IDeveloperDataControl

    ''' <summary>
    ''' Parameterless constructor used by the Windows Forms designer; it skips InitializeControl, so
    ''' the fields keep their defaults.
    ''' </summary>
    Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' True when the control info's Funktion item is "DropList"; then the text is read-only and the
    ''' list is loaded before the value is shown.
    ''' </summary>
    Private _dropList As Boolean = False
    ''' <summary>
    ''' Drop-down list height in pixels, computed once in InitializeControl from AnzZeilen and the
    ''' item height.
    ''' </summary>
    Private _height As Integer
    Private _dropDownWidth As Integer
    Private _foreColor As Color

    ''' <summary>
    ''' Number of list rows the drop-down shows at once.
    ''' </summary>
    Const AnzZeilen As Integer = 8

    ''' <summary>
    ''' Any error while building or configuring the control is rethrown as a DeveloperException
    ''' carrying the control info, so the failing control can be identified.
    ''' </summary>
    Friend Sub New(ByVal ctrlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctrlInfo, karteiBL)

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            InitializeControl()
        Catch ex As Exception
            Throw New DeveloperException(Me.CtlInfo, ex)
        End Try
    End Sub

#Region "Control-Eigenschaften"

    Private Sub InitializeControl()

        ' A read-only base hides the first right-hand editor button, so the list cannot be opened.
        If Me.IsBaseReadonly() Then
            Me.TxtBox.ReadOnly = True
            Me.TxtBox.Appearance.BackColor = Me.GetBgColor(True)
            Me.TxtBox.ButtonsRight.Item(0).Visible = False
        End If

        Const FUNKTION_DROP_LIST As String = "DropList"

        Dim funktionInhalt As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Funktion)
        ' DropList keeps the text read-only but uses the editable background colour, since the
        ' user still changes the value by picking from the list.
        If funktionInhalt IsNot Nothing AndAlso funktionInhalt = FUNKTION_DROP_LIST Then
            _dropList = True
            Me.TxtBox.ReadOnly = True
            Me.TxtBox.Appearance.BackColor = GetBgColor(False)
        End If

        Me.TxtBox.DisplayStyle = Me.GetDisplayStyle()

        Dim fontStyle As GcfStyleInfo.DeveloperFontStyle
        fontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Worksheet)

        Me.TxtBox.Appearance.ForeColor = fontStyle.ForeColor
        Dim dataTyp = Me.KarteiBL.DataGis.Table(Me.KarteiBL.DlgInfo.Tabelle).Column(Me.CtlInfo.DbSpalte).DataTyp
        Select Case dataTyp
            ' Numeric column types are right-aligned and all others left-aligned.
            Case MapInfo.Types.DataType.Decimal, MapInfo.Types.DataType.Float, MapInfo.Types.DataType.Integer,
                 MapInfo.Types.DataType.SmallInt
                Me.TxtBox.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
            Case Else
                Me.TxtBox.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
        End Select

        ' Enlarges rows to fit the worksheet font, e.g. font height 16 with ItemHeight 13 gives
        ' ItemHeight 18.
        If Me.LstBox.ItemHeight < fontStyle.Font.Height Then
            Me.LstBox.ItemHeight = fontStyle.Font.Height + 2
        End If
        ' For example, ItemHeight 15 and a vertical margin of 6 give 8 * 15 + 6 - 2 = 124 pixels.
        Me._height = AnzZeilen * Me.LstBox.ItemHeight + Me.LstBox.Margin.Vertical - 2

        Dim dropDownWidthStr As String = Me.CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Funktion2)

        Dim dropDownWidth As Integer
        ' Funktion2 holds the drop-down width in grid columns: "20" with SpaltenAbstand 8 gives
        ' 160 pixels, while a missing, non-integer or non-positive value falls back to the text
        ' box width.
        If Regexp.IsInteger(dropDownWidthStr) Then
            dropDownWidth = Integer.Parse(dropDownWidthStr)
        Else
            dropDownWidth = 0
        End If
        If 0 < dropDownWidth Then
            dropDownWidth *= Me.KarteiBL.DlgInfo.SpaltenAbstand
        Else
            dropDownWidth = Me.TxtBox.Width
        End If
        Me._dropDownWidth = dropDownWidth
        _foreColor = fontStyle.ForeColor
    End Sub

#End Region

    Private Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Try
            ' The list must be filled first so GetItemValue below has entries to match against.
            If Me._dropList Then
                Me.AddValues()
            End If

            Dim dbValue As String = CStr(Me.BL.GetDataValue(Me.CtlInfo))
            Me.TxtBox.Text = dbValue


            If Me._dropList Then
                ' In VB a String compared with Nothing is also true when it is empty, so this runs
                ' when the text box ended up empty although the stored value was not.
                If Me.TxtBox.Text = Nothing AndAlso Not dbValue = "" Then
                    Me.TxtBox.Text = GetItemValue(dbValue)
                End If
            End If
        Catch ex As Exception
            Throw New DeveloperException(Me.CtlInfo, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from BL.GetBrowseBoxValues: Nothing and values that turn into empty text
    ''' are skipped, and dates are shown as short date strings.
    ''' </summary>
    Private Sub AddValues()
        Dim wert As Object
        Dim text As String
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.LstBox.BeginUpdate()
            Me.LstBox.Items.Clear()
            Dim tabLstBox As ArrayList = BL.GetBrowseBoxValues(Me.CtlInfo)
            If tabLstBox.IsNotNull() Then
                For Each wert In tabLstBox
                    If wert Is Nothing Then
                        text = ""
                    Else
                        If TypeOf wert Is DateTime Then
                            text = (CDate(wert)).ToShortDateString()
                        Else
                            text = wert.ToString
                        End If
                    End If
                    If text <> "" Then Me.LstBox.Items.Add(text)
                Next
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        Finally
            Me.Cursor = Cursors.Default
            Me.LstBox.EndUpdate()
            RaiseEvent Lst1ValuesAdded()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first list entry that contains pText as a substring, or "" if no entry does.
    ''' </summary>
    Private Function GetItemValue(ByVal pText As String) As String
        Dim index As Integer
        For index = 0 To Me.LstBox.Items.Count - 1
            If CStr(Me.LstBox.Items.Item(index)).Contains(pText) Then
                Return CStr(Me.LstBox.Items.Item(index))
            End If
        Next
        Return ""
    End Function

    Friend Sub ResetData()
        Me.TxtBox.Text = ""
    End Sub

    Private Sub ResetDataIf() Implements IDeveloperDataControl.ResetData
        Me.ResetData()
    End Sub

#Region "Control-Events"

    ''' <summary>
    ''' Refills the list every time the drop-down opens, so it reflects current data, and preselects
    ''' the entry that equals the current text.
    ''' </summary>
    Private Sub Txt1BeforeEditorButtonDropDown(ByVal sender As Object,
                                               ByVal e As BeforeEditorButtonDropDownEventArgs) _
        Handles TxtBox.BeforeEditorButtonDropDown

        Dim actText As String = ""
        Try
            actText = Me.TxtBox.Text
            Me.AddValues()
            Me.LstBox.Height = Me._height
            Me.LstBox.Width = Me._dropDownWidth
            If Me.LstBox.Items.Contains(actText) Then Me.LstBox.SelectedItem = actText
        Catch ex As Exception
            Info.Message.Show(ex)
        Finally
            ' Writes the captured text back so the text box keeps the user's value even if the
            ' refill, or a selection change it caused, altered or failed.
            Me.TxtBox.Text = actText
        End Try
    End Sub

    Private Sub Txt1BeforeExitEditMode(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs) _
        Handles TxtBox.BeforeExitEditMode
        Try
            Dim retMsgText As String = Nothing
            ' SetDataValue returns the value as stored and may return a message, and the text box
            ' shows the returned value.
            Dim retWert As String = Me.KarteiBL.SetDataValue(Me.CtlInfo, Me.TxtBox.Text, retMsgText)
            Me.TxtBox.Text = retWert

            If retMsgText IsNot Nothing AndAlso retMsgText <> "" Then
                Dim label As String = Me.CtlInfo.Text1
                ' In the message, the column name is replaced by "label (column)", using Text1 or
                ' else Text2, so the user sees the familiar caption.
                If label = "" Then label = Me.CtlInfo.Text2
                If label <> "" Then
                    retMsgText = retMsgText.Replace(Me.CtlInfo.DbSpalte, label + " (" + Me.CtlInfo.DbSpalte + ")")
                End If
                CynoDor.Win.Dialogs.MessageBox.ShowInfo(retMsgText)
            End If

            If Me.TxtBox.Text = Nothing AndAlso Not retWert = "" Then
                Me.TxtBox.Text = GetItemValue(retWert)
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub Lst1DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) _
        Handles LstBox.DrawItem
        Try
            ' Index is -1 when there is no item to draw.
            If e.Index <> -1 Then
                e.DrawBackground()
                Using brush As New SolidBrush(Me._foreColor)
                ' The selected row uses the system highlight text colour, and other rows use the
                ' configured worksheet colour.
                If e.Index = Me.LstBox.SelectedIndex Then
                    brush.Color = SystemColors.HighlightText
                Else
                    brush.Color = Me._foreColor
                End If
                e.Graphics.DrawString(CStr(Me.LstBox.Items(e.Index)), e.Font, brush,
                                      New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
                End Using
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Friend Event Txt1ButtonClick(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
    Private Sub Txt1EditorButtonClick(ByVal sender As Object, ByVal e As EditorButtonEventArgs) _
        Handles TxtBox.EditorButtonClick
        Try
            RaiseEvent Txt1ButtonClick(sender, e)
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Friend Event Txt1TextChanged()
    Private Sub UteTxt1TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtBox.TextChanged
        Try
            RaiseEvent Txt1TextChanged()
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Friend Event Lst1SelectedIndexChanged(ByRef handled As Boolean)
    Friend Event Lst1ValuesAdded()
    Private Sub UteLst1SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles LstBox.SelectedIndexChanged
        Try
            ' Reacts only while the list is shown, so selections set in code while the drop-down
            ' is closed do not overwrite the text.
            If Me.LstBox.Visible Then
                Dim handled As Boolean = False
                ' A subscriber can set handled to True to take over and stop the selected text
                ' from being copied.
                RaiseEvent Lst1SelectedIndexChanged(handled)
                If Not handled Then
                    If Me.LstBox.SelectedItem IsNot Nothing Then
                        Me.TxtBox.Text = Me.LstBox.SelectedItem.ToString()
                    End If
                End If
                ' The drop-down closes after every visible selection, whether or not it was
                ' handled.
                Me.TxtBox.CloseEditorButtonDropDowns()
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

#End Region

    Private Sub Lst1MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LstBox.MouseMove
        Try
            Dim toolTipText As String = Me.GetListBoxToolTip(Me.LstBox, e.X, e.Y)
            Me.ToolTip1.SetToolTip(Me.LstBox, toolTipText)
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' KarteiBL raises this for one control at a time, and only the control whose Id matches
    ''' reloads its value.
    ''' </summary>
    Private Sub RefreshData(ByVal ctlId As Long) Handles KarteiBL.RefreshData
        Try
            If Me.CtlInfo.Id = ctlId Then
                Me.InitializeData()
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Read-only also hides the drop-down button and switches the background colour.
    ''' </summary>
    Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
        Me.TxtBox.ReadOnly = value
        Me.TxtBox.BackColor = Me.GetBgColor(Me.TxtBox.ReadOnly)
        Me.DropDownButton.Visible = Not value
    End Sub

    ''' <summary>
    '''   Ermittelt den Tooltiptext der Listbox.
    ''' </summary>
    ''' <returns>
    '''   Wenn die Anzeigebreite bzw. die Anzeigehöhe kleiner dem Ausgabetext des Items sind, wird der Text des Items zurückgegeben.
    '''   Ansonsten wird leer zurückgegeben.
    ''' </returns>
    Private Function GetListBoxToolTip(ByVal lst As ListBox, ByVal x As Integer, ByVal y As Integer) As String
        ' Returns the item text only when it is wider than the list or taller than a row, i.e.
        ' when it would be clipped.
        Using grafx As Graphics = Me.CreateGraphics()
        If lst.Items.Count = 0 Then
            Return ""
        End If
        Dim font As Font = lst.Font
        Dim index As Integer = ListBoxIndexMousePosition(lst, x, y)
        Dim str As String = lst.GetItemText(lst.Items(index))
        Dim stringSize As SizeF = grafx.MeasureString(str, font)
        If CInt(stringSize.Width) > lst.Width OrElse CInt(stringSize.Height) > lst.ItemHeight Then
            Return str
        End If
        Return ""
        End Using
    End Function

    ''' <summary>
    '''   Gibt den Index des Items der Listbox an der Maus-Cursor-Position zurück.
    ''' </summary>
    Private Function ListBoxIndexMousePosition(ByVal lst As ListBox, ByVal x As Integer, ByVal y As Integer) As Integer
        Try
            Dim index As Integer
            Dim siRect As New Point(x, y)
            Dim listBoxRect As New Rectangle(lst.Location, lst.Size)

            If siRect.X > listBoxRect.Left AndAlso siRect.X < listBoxRect.Right AndAlso
               siRect.Y > listBoxRect.Top AndAlso siRect.Y < listBoxRect.Bottom Then
                ' Converts y to a row: y 50, Top 0, margins 3 + 3 and ItemHeight 15 give (50 - 6)
                ' \ 15 = 2, plus TopIndex for scrolled rows.
                Dim coordinateYWithinControl As Integer = siRect.Y - listBoxRect.Top - lst.Margin.Top - lst.Margin.Bottom
                index = (coordinateYWithinControl \ lst.ItemHeight) + lst.TopIndex

                If index >= 0 AndAlso index <= lst.Items.Count - 1 Then
                    Return index
                End If
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
            ' -1 is returned only after an exception, while a point outside the list or beyond the
            ' last item falls through to 0.
            Return -1
        End Try
        Return 0
    End Function
End Class
End Namespace
