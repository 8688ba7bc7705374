Imports CynoDor.Developer.Win.Controls
Imports CynoDor.Win.Dialogs
Imports CynoDor.Contracts.Developer

Namespace Controls
Partial Class DropList
  Inherits BaseLabeled
  Implements IDeveloperDataControl


#Region "Member"

  ''' <summary>
  ''' This is True only when the DropListMode item is exactly "DropDown"; only then does typed text
  ''' get saved through TextChanged.
  ''' </summary>
  Private _dropdown As Boolean = False
  ''' <summary>
  ''' This blocks TextChanged saves while InitializeData sets the loaded value.
  ''' </summary>
  Private _isLoading As Boolean

#End Region

  Public Sub New()
    MyBase.New()

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

  End Sub

#Region "Sub New, Initialization"

  Public Sub New(ByVal ctlInfo As GcfControlInfo, _
                 ByVal karteiBL As KarteiBL)
    MyBase.New(ctlInfo, karteiBL)
    Try
      InitializeComponent()
      InitializeControl()
    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub

  Private Sub InitializeControl()
    InitializeList() ' vorm SetEditMode aufrufen
    ComboBox.ReadOnly = IsBaseReadonly()

    ' Der ReadOnly-StyleWert macht nur Sinn, wenn die Checkbox immer disabled ist. Da das aber
    ' nicht so ist, muss auch diese DropListBox nur noch readonly sein.
    ' Sie erbt vom Basislabel-EditMode (Disabled, ReadOnly oder Edit). SetEditMode() wird also
    ' automatisch gesetzt. Wird der EditMode mittels SetEditMode geändert, setzen wir nur den
    ' anderen EditMode an der Userkontrol.
    ' Beispiel: EditMode Notstromstation (HERSTSTAT.NOTST) auf Readonly

    If ComboBox.ReadOnly Then ' Can happen in anlageninfot, i.e StrA8 (Straßenachse)
      ComboBox.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
      ComboBox.Editor.ExitEditMode(True, False)
    End If

    'dropdown style
    Dim value As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DropListMode)
    If value IsNot Nothing Then
      ' Any other value keeps the DropDownList style from the designer.
      If value = "DropDown" Then
        _dropdown = True
        ComboBox.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
      End If
    End If

    ComboBox.BackColor = GetBgColor(ComboBox.ReadOnly)
    ComboBox.DisplayStyle = GetDisplayStyle()
    Dim style As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Value)
    ComboBox.ItemAppearance.ForeColor = style.ForeColor
  End Sub


  Private Sub InitializeList()
    Dim values As IEnumerable(Of ListBoxItem) = BL.GetDropListValues(CtlInfo)
    ' Nothing leaves the list empty.
    If values Is Nothing Then
      Exit Sub
    End If
    Dim lstItem As Infragistics.Win.ValueListItem
    For Each item As ListBoxItem In values
      lstItem = New Infragistics.Win.ValueListItem
      lstItem.DataValue = item.Value
      lstItem.DisplayText = item.Text
      ComboBox.Items.Add(lstItem)
    Next

  End Sub

  Private Function GetListViewItem(ByVal value As String) As Infragistics.Win.ValueListItem

    Dim itemEnum As Infragistics.Win.ValueListItemEnumerator = ComboBox.Items.GetEnumerator()

    Do While itemEnum.MoveNext()
      Dim item As Infragistics.Win.ValueListItem = itemEnum.Current
      ' This compares as strings, so values of any type match their text form. The first match
      ' wins, and no match returns Nothing, which clears the selection in SetValue.
      If item.DataValue.ToString() = value Then
        Return item
      End If
    Loop

    Return Nothing

  End Function

#End Region

#Region "Sub InitializeData, SaveData, ResetData"

  Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
    Try
      _isLoading = True
      Dim value As String = CStr(BL.GetDataValue(CtlInfo))
      SetValue(value)

      ' Leere Combobox? Nimmt den ersten Wert, z.B. ZRAT-Combobox (ohne DropDownMode)
      If ComboBox.SelectedIndex = -1 Then
        If Not _dropdown Then
          ' A stored value that is not in the list is reported before it is replaced; "" and "0"
          ' are replaced without a message.
          If Not (value = "" Or value = "0") Then
            Dim msg As String = Resources.Resources.DLG_0258
            MessageBox.ShowInfo(String.Format(msg, value, CtlInfo.Text1, CtlInfo.DbSpalte, Environment.NewLine))
          End If
          ' This selects the first entry and saves it at once, so loading alone can change the
          ' record.
          If ComboBox.Items.Count > 0 Then
            ComboBox.SelectedIndex = 0
            SaveDropListData()
          End If
        Else
          ' _isLoading is still True here, so TextChanged does not save this text.
          ComboBox.Text = value ' Angezeigten Wert in der Combobox (new value would be nice but not necessary)
        End If
      End If

    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    Finally
      ' This is reset even when loading fails, so later text changes are saved again.
      _isLoading = False
    End Try
  End Sub

  Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
    ' In DropDown mode a TextChanged raised here runs with _isLoading False and saves the empty
    ' text.
    ComboBox.Text = ""
  End Sub

#End Region

#Region "Event-Handler: Cmb1"

  Private Sub Cmb1SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox.SelectionChangeCommitted
    SaveDropListData()
  End Sub

  Private Sub Cmb1TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox.TextChanged
    If _isLoading = True Then Exit Sub
    ' In DropDownList mode saves come only from SelectionChangeCommitted.
    If Not _dropdown Then Exit Sub ' _Cmb1TextChanged fires as well.
    SaveDropListData()
  End Sub

#End Region

  Private Sub SaveDropListData()
    Dim infofText As String = Nothing
    Try
      Dim dbValue As String
      ' The selected item's DataValue wins; typed text is used only when nothing is selected.
      If ComboBox.SelectedItem IsNot Nothing Then
        dbValue = ComboBox.SelectedItem.DataValue.ToString()
      Else
        dbValue = ComboBox.Text()
      End If
      dbValue = KarteiBL.SetDataValue(CtlInfo, dbValue, infofText)
      ' The value returned by SetDataValue, not the one sent, is reselected, so the display
      ' follows what was stored.
      SetValue(dbValue)

      'Infotext anzeigen, falls vorhanden
      If infofText IsNot Nothing AndAlso infofText <> "" Then
        MessageBox.ShowInfo(infofText)
      End If
    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

#Region "Sub SetValue / SetIsReadOnly"

  Private Sub SetValue(ByVal value As String)
    Dim item As Infragistics.Win.ValueListItem = GetListViewItem(value)
    ComboBox.SelectedItem = item
  End Sub

  Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
    ComboBox.ReadOnly() = value
    Me.ComboBox.Appearance.BackColor = GetBgColor(ComboBox.ReadOnly())
    ' InitializeControl sets this button only for read-only; this handler also restores it when
    ' editing is allowed again.
    ComboBox.DropDownButtonDisplayStyle = If(value,
                                             Infragistics.Win.ButtonDisplayStyle.Never,
                                             Infragistics.Win.ButtonDisplayStyle.Always)
  End Sub

#End Region

End Class
End Namespace
