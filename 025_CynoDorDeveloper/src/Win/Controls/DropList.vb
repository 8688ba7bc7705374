' Shows one data value as a combo box filled with BL's list entries and writes the chosen value
' back through KarteiBL. By default only listed entries can be picked and a save happens on a
' committed selection. When the control config asks for "DropDown", free text is allowed and every
' text change is saved. _isLoading stops those saves while InitializeData sets the stored value. A
' stored value that matches no entry is kept as text in DropDown mode; otherwise a message appears
' and the first entry is selected and saved.
Imports CynoDor.Win.Dialogs
Imports CynoDor.Contracts.Developer
Imports CynoDor.Project.ManagementData.Config
Namespace Win.Controls
    Friend Class DropList
        Inherits BaseLabeled
        Implements IDeveloperDataControl


        ''' <summary>
        ''' True only when the control config returns exactly "DropDown"; it enables free text and
        ''' saving on each text change.
        ''' </summary>
        Private _dropdown As Boolean = False
        ''' <summary>
        ''' Set while InitializeData puts the stored value into the box, so the TextChanged events
        ''' it raises are not written back.
        ''' </summary>
        Private _isLoading As Boolean

#Region "Constructor"
        ''' <summary>
        ''' Builds only the designer components; no list entries, config or data are loaded.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        End Sub

        Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL)
            ' Dieser Aufruf ist für den Designer erforderlich.
            Try
                InitializeComponent()
                ' Needs the ComboBox created by InitializeComponent, so it must run after it.
                InitializeControl()
            Catch ex As Exception
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        End Sub

        Private Sub InitializeControl()
            InitializeList()
            ComboBox.ReadOnly = IsBaseReadonly()
            ' A read-only box hides its dropdown button and leaves edit mode so the value cannot
            ' be changed.
            If ComboBox.ReadOnly Then
                ComboBox.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
                ComboBox.Editor.ExitEditMode(True)
            End If
            Dim res As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Choose_Edit_Dropdown)

            ' Nothing or any other setting keeps the default pick-only style.
            If res IsNot Nothing AndAlso res = "DropDown" Then
                _dropdown = True
                ComboBox.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown 'einstellbar
            End If
            ' The background follows the read-only state, and the item color comes from the
            ' ListBox font style.
            ComboBox.BackColor = GetBgColor(ComboBox.ReadOnly)
            ComboBox.DisplayStyle = GetDisplayStyle()
            Dim fontstyle As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.ListBox)
            ComboBox.ItemAppearance.ForeColor = fontstyle.ForeColor
        End Sub

#End Region

#Region "Init"

        Private Sub InitializeList()
            ' If BL returns Nothing the list stays empty; each entry keeps its value as DataValue
            ' and shows its text.
            Dim values As IEnumerable(Of ListBoxItem) = BL.GetDropListValues(CtlInfo)
            If values IsNot Nothing Then
                For Each val As ListBoxItem In values
                    Dim listItem As New Infragistics.Win.ValueListItem()
                    listItem.DataValue = val.Value

                    listItem.DisplayText = val.Text
                    ComboBox.Items.Add(listItem)
                Next
            End If
        End Sub

        Private Function GetListViewItem(ByVal value As String) As Infragistics.Win.ValueListItem
            ' Compares the string form of each DataValue and returns the first match; Nothing
            ' means no entry matches.
            For Each Item As Infragistics.Win.ValueListItem In ComboBox.Items
                If Item.DataValue.ToString() = value Then
                    Return Item
                End If
            Next
            Return Nothing
        End Function

        Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
            Try
                _isLoading = True
                Dim value As String = CType(BL.GetDataValue(CtlInfo), String)
                SetValue(value)
                ' SelectedIndex -1 means SetValue found no entry for the stored value.
                If ComboBox.SelectedIndex = -1 Then
                    If _dropdown Then
                        ComboBox.Text = value
                    Else
                        'Sonderfall noch nicht initialisiert ohne Dropdown
                        If value <> "" AndAlso value <> "0" Then
                            Dim msg As String = Resources.Resources.DLG_0258
                            msg = String.Format(msg, value, CtlInfo.Text1, CtlInfo.DbSpalte, Environment.NewLine)
                            MessageBox.ShowInfo(msg)
                        End If
                        If ComboBox.Items.Count > 0 Then
                            ComboBox.SelectedIndex = 0
                            SaveDropListData()
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            Finally
                ' Reset in Finally so that later edits are saved even if loading failed.
                _isLoading = False
            End Try
        End Sub

#End Region


        Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
            ' Only the text is cleared; the list entries remain.
            ComboBox.Text = ""
        End Sub

        Private Sub Cmb1SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox.SelectionChangeCommitted
            SaveDropListData()

        End Sub

        Private Sub Cmb1TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox.TextChanged
            ' In pick-only mode text changes are not saved here; SelectionChangeCommitted covers
            ' those saves.
            If Not _isLoading AndAlso _dropdown Then
                SaveDropListData()
            End If
        End Sub

        Private Sub SaveDropListData()
            Dim errMsg As String = Nothing
            Try
                Dim value As String
                ' A selected entry's DataValue takes precedence; the typed text is used only when
                ' nothing is selected.
                If ComboBox.SelectedItem IsNot Nothing Then
                    value = ComboBox.SelectedItem.DataValue.ToString()
                Else
                    value = ComboBox.Text
                End If
                ' KarteiBL returns the value to show, which may differ from the one passed in; a
                ' non-empty errMsg is shown as an info message, not thrown.
                value = KarteiBL.SetDataValue(CtlInfo, value, errMsg)

                SetValue(value)
                If errMsg IsNot Nothing AndAlso errMsg <> "" Then
                    MessageBox.ShowInfo(errMsg)
                End If
            Catch ex As Exception
                Info.Message.Show(ex)
            End Try
        End Sub

        Private Sub SetValue(ByVal value As String)
            ' Selects the matching entry, or clears the selection when no entry matches.
            Dim NewValue As Infragistics.Win.ValueListItem = GetListViewItem(value)
            ComboBox.SelectedItem = NewValue
        End Sub

        Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
            ComboBox.ReadOnly = value
            ComboBox.Appearance.BackColor = GetBgColor(ComboBox.ReadOnly)
            ' Unlike InitializeControl, this does not leave edit mode; the dropdown button is
            ' shown always while editable.
            ComboBox.DropDownButtonDisplayStyle = If(value, Infragistics.Win.ButtonDisplayStyle.Never, Infragistics.Win.ButtonDisplayStyle.Always)
        End Sub


    End Class

End Namespace
