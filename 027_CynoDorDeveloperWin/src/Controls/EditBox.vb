' Hosts one editor for a single data field: a masked editor for numbers and strings, a date-time
' editor for date or time columns, or a plain text box for everything else. InitializeControl
' picks the editor from the column's data type, taken from the bound database column or else from
' the format string. Values come in through InitializeData and ResetData, which both go through
' SetValue. Edited values go back out when an editable editor loses focus: CheckNewValue validates
' them with KarteiBL, stores them, and shows the stored value again. SetIsReadOnly switches
' between read-only and editable later and rewires the Leave handlers to match.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis.IGisData.ITable
Imports CynoDor.Fehler
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Win.Controls
Imports CynoDor.Win.Dialogs
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace Controls
Partial Class EditBox
    Inherits BaseLabeled
    Implements IDeveloperDataControl
    ''' <summary>
    ''' Set once in InitializeControl and decides which of the three editors is created.
    ''' </summary>
    Private _colDataType As IColumn.ColDataType
    ''' <summary>
    ''' Only one of the three editor fields is set after construction; GetValue, SetValue,
    ''' EditorControl and SetIsReadOnly each check for Nothing to find it.
    ''' </summary>
    Private WithEvents _maskEditor As UltraMaskedEdit
    Private WithEvents _dateEditor As UltraWinEditors.UltraDateTimeEditor
    Private WithEvents _textEditor As TextBox

    ''' <summary>
    ''' {0} takes the rejected input mask and {1} the database column name.
    ''' </summary>
    Private Const FormatExceptionMessage As String = "Ungültige Formatangabe {0} für Spalte {1}."

    ''' <summary>
    ''' Holds the font colour for negative numbers, read from the NegativeText item. When that item
    ''' is empty, the colour stays at its default, whose Name is "0", and SetValue does no negative
    ''' colouring.
    ''' </summary>
    Private Property NegativeStyle As Color
    Private Property IsReadOnly As Boolean

    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen
    End Sub

    ''' <summary>
    ''' Any failure during setup is rethrown as a DeveloperException that carries this control's
    ''' info.
    ''' </summary>
    Sub New(ByVal ctrlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.new(ctrlInfo, karteiBL)
        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen
            InitializeControl()
        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns whichever editor was created, checking the text box first.
    ''' </summary>
    ReadOnly Property EditorControl As Control
        Get
            If _textEditor IsNot Nothing Then
                Return _textEditor
            ElseIf _maskEditor IsNot Nothing Then
                Return _maskEditor
            ElseIf _dateEditor IsNot Nothing Then
                Return _dateEditor
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The masked editor's value is returned as a string, the date editor's value as it is, and
    ''' otherwise the text box's text.
    ''' </summary>
    Private Function GetValue() As Object
        If _maskEditor IsNot Nothing Then
            Return _maskEditor.Value.ToString()
        ElseIf _dateEditor IsNot Nothing Then
            Return _dateEditor.Value
        Else
            Return _textEditor.Text
        End If
    End Function
    ''' <summary>
    ''' In the masked editor an empty value is shown as 0. A value that parses as a negative number
    ''' gets NegativeStyle, and any other number gets the field font colour. For example, with
    ''' NegativeStyle red, "-3.5" turns red and "2" goes back to the normal colour. In the date
    ''' editor an empty value clears the date. Errors from assigning the value become a
    ''' WarningException that names the value, the label and the expected type.
    ''' </summary>
    Private Sub SetValue(ByVal val As Object)
        If _maskEditor.IsNotNull Then
            Try
                If val.ConvertToString.IsEmpty Then
                    val = 0
                End If
                If NegativeStyle.Name <> "0" Then
                    Dim dblVal As Double
                    If Double.TryParse(val, dblVal) Then
                        If dblVal < 0 Then
                            _maskEditor.Appearance.ForeColor = NegativeStyle
                        Else
                            Dim fs As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.FELD)
                            _maskEditor.Appearance.ForeColor = fs.ForeColor
                        End If
                    End If
                End If
                _maskEditor.Value = val
            Catch ex As Exception
                Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0002, val, _
                                                         CtlInfo.Text1, _
                                                         _maskEditor.EditAs.ToString()))
            End Try
        ElseIf _dateEditor.IsNotNull Then
            If val.ConvertToString.IsEmpty() Then
                val = Nothing
            End If
            Try
                _dateEditor.Value = val
            Catch ex As Exception
                ' The date range is added to the warning so the user sees which dates are
                ' accepted.
                Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0002, val, CtlInfo.Text1, "gültiges Datum") & " (1.1.1753 - 31.12.9998)")
            End Try
        Else
            _textEditor.Text = val.ConvertToString
        End If
    End Sub
    ''' <summary>
    ''' Starts with no prompt character; MaskEditorEnter shows "_" prompts only while the editor has
    ''' focus.
    ''' </summary>
    Private Sub InitMaskEditor(bgColor As Color)
        _maskEditor = New UltraMaskedEdit
        With _maskEditor
            .Dock = DockStyle.Fill
            .Location = New Point(0, 0)
            .Size = New Size(304, 21)
            .AlphaBlendMode = AlphaBlendMode.Disabled
            .PromptChar = vbNullChar
            .Appearance.TextHAlign = HAlign.Right
            .ReadOnly = IsReadOnly
            .DisplayStyle = GetDisplayStyle()
            .Appearance.BackColor = bgColor
            ' Literal characters from the mask are kept in the displayed text.
            .DisplayMode = MaskMode.IncludeLiterals
            .AutoSize = False
            ' Save on leave is wired only while the control is editable. SetIsReadOnly adds or
            ' removes these handlers later.
            If Not .ReadOnly Then
                AddHandler .Enter, AddressOf MaskEditorEnter
                AddHandler .Leave, AddressOf MaskEditorLeave
            End If
        End With
        Controls.Add(_maskEditor)
    End Sub
    Private Sub InitDateEditor(bgColor As Color)
        ' The width at or below which an editable date or date-time editor hides its drop-down
        ' button; each data type sets its own width.
        Dim controlWidth As Integer = 85
        _dateEditor = New UltraWinEditors.UltraDateTimeEditor
        With _dateEditor
            .Dock = DockStyle.Fill
            .Location = New Point(0, 0)
            .Size = New Size(304, 21)
            .ReadOnly = IsReadOnly
            .DisplayStyle = GetDisplayStyle()
            .BackColor = bgColor
            .AutoSize = False
            Select Case _colDataType
                Case IColumn.ColDataType.Datum
                    .MaskInput = "{date}"
                    controlWidth = 85
                Case IColumn.ColDataType.Datum_Uhrzeit
                    .MaskInput = "{date} {longtime}"
                    controlWidth = 120
                Case IColumn.ColDataType.Uhrzeit
                    .MaskInput = "{longtime}"
                    controlWidth = 60
            End Select
            If Not .ReadOnly Then
                AddHandler .Leave, AddressOf ControlLeave
            End If
        End With
        Controls.Add(_dateEditor)
        ' Editable date and date-time editors lose the drop-down button when they are too narrow.
        ' For example, a Datum editor 80 pixels wide shows no button, while a 100-pixel one keeps
        ' its default. Read-only and time-only editors always show the button.
        If Not _dateEditor.ReadOnly AndAlso _
            _colDataType <> IColumn.ColDataType.Uhrzeit Then
            If _dateEditor.Width <= controlWidth Then
                _dateEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.Never
            End If
        Else
            _dateEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.Always
        End If

    End Sub
    Private Sub InitTextEditor(bgColor As Color)
        _textEditor = New TextBox
        With _textEditor
            .Dock = DockStyle.Fill
            .Location = New Point(0, 0)
            .Size = New Size(304, 21)
            .ReadOnly = IsReadOnly
            .BackColor = bgColor
            .AutoSize = False
            .ShowOverflowIndicator = True
            If Not .ReadOnly Then
                AddHandler .Leave, AddressOf ControlLeave
            End If
        End With
        Controls.Add(_textEditor)
    End Sub
    Private Sub InitializeControl()
        ' The field is read-only if the base control is read-only, or if the InputLook or
        ' OutputLook item is non-empty. It is editable only when none of these holds.
        IsReadOnly = Not ((Not IsBaseReadonly) AndAlso _
               CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.InputLook) = "") _
               OrElse CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.OutputLook) <> ""
        Dim decPlaces As Integer
        Dim maskInput As String
        Dim bgColor As Color = GetBgColor(IsReadOnly)
        TabStop = Not IsReadOnly
        ' A value starting with "#" is read as an HTML colour, and anything else as a colour name.
        Dim negSt As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.NegativeText)
        If Not String.IsNullOrEmpty(negSt) Then
            If negSt.StartsWithIC({"#"}) Then
                NegativeStyle = ColorTranslator.FromHtml(negSt)
            Else
                NegativeStyle = Color.FromName(negSt)
            End If
        End If
        Dim formatSplit() As String
        ' A bound column supplies its own type. Otherwise the digits after the first dot of the
        ' format decide: "{double:9.2}" gives 2 decimal places and Dez_Zahl, ".0" or no dot gives
        ' Ganze_Zahl, and non-numeric text after the dot gives Dez_Zahl. With neither a column nor
        ' a format the type is Nichts, which gets a text box.
        If CtlInfo.DbSpalte <> "" Then
            _colDataType = KarteiBL.DataGIS.Table(KarteiBL.DlgInfo.Tabelle).Column(CtlInfo.DbSpalte).DataTyp
        ElseIf CtlInfo.Format <> "" Then
            formatSplit = CtlInfo.Format.Split("."c)
            If formatSplit.Length > 1 AndAlso Not Integer.TryParse(formatSplit(1).Replace("}", ""), decPlaces) Then
                _colDataType = IColumn.ColDataType.Dez_Zahl
            Else
                If decPlaces = 0 Then
                    _colDataType = IColumn.ColDataType.Ganze_Zahl
                Else
                    _colDataType = IColumn.ColDataType.Dez_Zahl
                End If
            End If
        Else
            _colDataType = IColumn.ColDataType.Nichts
        End If
        ' Only numeric, string and Sachdaten types ask KarteiBL for an input mask; date types rely
        ' on the date editor's own masks.
        Select Case _colDataType
            Case IColumn.ColDataType.Ganze_Zahl, _
                 IColumn.ColDataType.String, _
                 IColumn.ColDataType.Sachdaten, _
                 IColumn.ColDataType.Dez_Zahl
                maskInput = KarteiBL.GetInputMask(CtlInfo).InputMask
            Case Else
                maskInput = ""
        End Select

        Select Case _colDataType
            Case IColumn.ColDataType.Ganze_Zahl,
                 IColumn.ColDataType.String,
                 IColumn.ColDataType.Dez_Zahl
                InitMaskEditor(bgColor)
                If _colDataType = IColumn.ColDataType.Dez_Zahl Then
                    _maskEditor.EditAs = EditAsType.Numeric
                    ' With no configured mask, one is built from the column: width 10 with 2
                    ' decimal places gives 10 - 3 = 7 integer digits and "{double:-7.2}".
                    If maskInput = "" Then
                        decPlaces = KarteiBL.DataGIS.Table(KarteiBL.DlgInfo.Tabelle).Column(CtlInfo.DbSpalte).DecPlaces
                        Dim colWidth As Integer = KarteiBL.DataGIS.Table(KarteiBL.DlgInfo.Tabelle).Column(CtlInfo.DbSpalte).Width
                        If decPlaces > 0 Then
                            colWidth -= 1 + decPlaces
                        End If
                        maskInput = "{double:-" + colWidth.ToString() + "." + decPlaces.ToString() + "}"
                    End If
                    Try
                        _maskEditor.InputMask = maskInput
                    Catch ex As Exception
                        ' An invalid mask is reported with the mask and the column highlighted;
                        ' the constructor then wraps this in a DeveloperException.
                        Throw New Exception(String.Format(FormatExceptionMessage, maskInput.Highlight(), CtlInfo.DbSpalte.Highlight()), ex)
                    End Try
                ElseIf _colDataType = IColumn.ColDataType.Ganze_Zahl OrElse
                       _colDataType = IColumn.ColDataType.String Then
                    ' Whole numbers and strings are edited as alphanumeric text, and a mask is
                    ' applied only if one is configured.
                    _maskEditor.EditAs = EditAsType.AlphaNumeric
                    If maskInput.IsNotEmpty() Then
                        Try
                            _maskEditor.InputMask = maskInput
                        Catch ex As Exception
                            Throw New Exception(String.Format(FormatExceptionMessage, maskInput.Highlight(), CtlInfo.DbSpalte.Highlight()), ex)
                        End Try
                    End If
                End If
            ' Sachdaten with a mask gets a numeric masked editor; without one, it gets a
            ' right-aligned text box.
            Case IColumn.ColDataType.Sachdaten
                If maskInput.IsNotEmpty Then
                    InitMaskEditor(bgColor)
                    Try
                        _maskEditor.InputMask = maskInput
                    Catch ex As Exception
                        Throw New Exception(String.Format(FormatExceptionMessage, maskInput.Highlight(), CtlInfo.DbSpalte.Highlight()), ex)
                    End Try
                    _maskEditor.EditAs = EditAsType.Numeric
                Else
                    InitTextEditor(bgColor)
                    _textEditor.TextAlign = HorizontalAlignment.Right
                End If
            Case IColumn.ColDataType.Datum,
                 IColumn.ColDataType.Datum_Uhrzeit,
                 IColumn.ColDataType.Uhrzeit
                InitDateEditor(bgColor)

            Case Else
                InitTextEditor(bgColor)
        End Select
    End Sub

    ''' <summary>
    ''' Loads the stored value for this control through SetValue, so the same empty-value and colour
    ''' rules apply.
    ''' </summary>
    Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Try
            SetValue(BL.GetDataValue(CtlInfo))
        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the editor by passing Nothing to SetValue, which applies that method's empty-value
    ''' handling for each editor type.
    ''' </summary>
    Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
        Try
            SetValue(Nothing)
        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub
    ''' <summary>
    ''' The primary-key check runs first. If it reports an error, the warning is shown and the
    ''' stored value is reloaded, which discards the entry. Otherwise the value is stored through
    ''' SetDataValue, the value it returns is shown in the editor, and any message it sets is shown
    ''' as information.
    ''' </summary>
    Private Function CheckNewValue() As Boolean
        Dim val As Object = GetValue()
        Dim errMsg As String = KarteiBL.CheckPrimaryKey(CtlInfo, val)
        If Not String.IsNullOrEmpty(errMsg) Then
            MessageBox.ShowWarning(errMsg)
            InitializeData()
            Return True
        End If

        val = KarteiBL.SetDataValue(CtlInfo, val, errMsg)
        SetValue(val)
        If errMsg IsNot Nothing AndAlso errMsg <> "" Then
            MessageBox.ShowInfo(errMsg)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Leave handler for the date and text editors. Errors are shown to the user because an
    ''' exception thrown inside an event handler has no caller to catch it.
    ''' </summary>
    Private Sub ControlLeave(sender As Object, e As EventArgs)
        Try
            If Not CheckNewValue() Then
                CType(sender, Control).Select()
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reacts to KarteiBL's RefreshData event and reloads the value only when the id matches this
    ''' control.
    ''' </summary>
    Private Sub RefreshData(ctlId As Long) Handles KarteiBL.RefreshData
        Try
            If CtlInfo.Id = ctlId Then
                InitializeData()
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub
    Private Sub MaskEditorEnter(ByVal sender As Object, ByVal e As EventArgs)
        Try
            _maskEditor.PromptChar = "_"c
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the value before hiding the prompt again. If saving throws, the "_" prompt stays
    ''' visible.
    ''' </summary>
    Private Sub MaskEditorLeave(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not CheckNewValue() Then
                CType(sender, Control).Select()
            End If
            _maskEditor.PromptChar = vbNullChar
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every handler is removed before it is added back, so repeated calls never attach it twice.
    ''' Removing a handler that is not attached does nothing in VB.
    ''' </summary>
    Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
        IsReadOnly = value
        TabStop = Not value
        Dim bgColor As Color = GetBgColor(IsReadOnly)
        If _maskEditor.IsNotNull Then
            _maskEditor.ReadOnly = value
            _maskEditor.Appearance.BackColor = bgColor
            RemoveHandler _maskEditor.Enter, AddressOf MaskEditorEnter
            RemoveHandler _maskEditor.Leave, AddressOf MaskEditorLeave
            If Not value Then
                AddHandler _maskEditor.Enter, AddressOf MaskEditorEnter
                AddHandler _maskEditor.Leave, AddressOf MaskEditorLeave
            End If
        End If
        If _dateEditor.IsNotNull Then
            _dateEditor.ReadOnly = value
            _dateEditor.BackColor = bgColor
            RemoveHandler _dateEditor.Leave, AddressOf ControlLeave
            If Not value Then
                AddHandler _dateEditor.Leave, AddressOf ControlLeave
            End If
        End If
        If _textEditor.IsNotNull Then
            _textEditor.ReadOnly = value
            _textEditor.BackColor = bgColor
            RemoveHandler _textEditor.Leave, AddressOf ControlLeave
            If Not value Then
                AddHandler _textEditor.Leave, AddressOf ControlLeave
            End If
        End If
    End Sub
End Class
End Namespace
