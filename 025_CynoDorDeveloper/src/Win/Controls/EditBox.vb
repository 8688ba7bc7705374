' Shows one data field of a form as a single editor, which is a masked numeric editor, a date/time
' editor or a plain text box, chosen from the column's data type or the configured format. The
' special constructor decides read-only state, negative colour and type, then builds exactly one
' editor, so GetValue, SetValue and EditorControl test which editor field is non-null. Values come
' in through InitializeData (from BL) or the KarteiBL.RefreshData event. On Leave they go back
' through CheckNewValue, which validates, stores and redisplays them. SetIsReadOnly later toggles
' editability and moves the Leave/Enter handlers to match.
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Developer
Imports CynoDor.Resources.Resources
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Fehler
Imports CynoDor.Win.Dialogs

Namespace Win.Controls

Friend Class EditBox
    Implements IDeveloperDataControl

    ''' <summary>
    ''' Resolved once in InitializeControl and then reused by InitDateEditor to pick the mask and
    ''' minimum width.
    ''' </summary>
    Private _colDataType As Contracts.Gis.IGisData.ITable.IColumn.ColDataType

    ''' <summary>
    ''' Placeholders are the input mask and the column name, both highlighted, when assigning
    ''' InputMask throws.
    ''' </summary>
    Const FormatExceptionMessage As String = "Ungültige Formatangabe {0} für Spalte {1}."

    Private WithEvents _maskEditor As Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit
    Private WithEvents _dateEditor As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private WithEvents _textEditor As CynoDor.Win.Controls.TextBox

    ''' <summary>
    ''' Stays the default, unset colour unless NEGATIVE_STYLE is configured; SetValue tests this
    ''' through its Name.
    ''' </summary>
    Private Property NegativeStyle As Color
    Private Property IsReadOnly As Boolean

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Any failure while building the control is rethrown as a DeveloperException carrying CtlInfo,
    ''' so the error points to the failing field.
    ''' </summary>
    Public Sub New(ByVal ctrlInfo As GcfControlInfo, ByVal kartei As KarteiBL)
        MyBase.New(ctrlInfo, kartei)
        Try
            InitializeComponent()
            InitializeControl()
        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub

    Public ReadOnly Property EditorControl As Control
        Get
            ' Only one editor is ever created, so this returns whichever exists, checking the text
            ' editor first.
            Return If(_textEditor IsNot Nothing, _textEditor, If(_maskEditor IsNot Nothing, _maskEditor, If(_dateEditor IsNot Nothing, _dateEditor, Nothing)))
        End Get
    End Property

    Private Function GetValue() As Object
        If _maskEditor IsNot Nothing Then
            ' The mask editor's value is returned as a string, so callers get text even for
            ' numeric masks.
            Return _maskEditor.Value.ToString
        ElseIf _dateEditor IsNot Nothing Then
            Return _dateEditor.Value
        Else
            Return _textEditor.Text
        End If
    End Function

    Private Sub SetValue(ByVal val As Object)
        ' Each branch mirrors the editor kinds created in InitializeControl; the text box branch
        ' is the fallback.
        If _maskEditor.IsNotNull Then
            Try
                ' Empty or null input is shown as 0 in a numeric mask rather than left blank.
                If ObjectExtensions.ConvertToString(val, "").IsEmpty Then
                    val = 0
                End If
                ' The colour switch runs only when a negative style was configured; a value that
                ' does not parse as Double keeps its current colour.
                If NegativeStyle.Name <> "0" Then
                    Dim v As Double
                    If Double.TryParse(val, v) Then
                        If v < 0 Then
                            _maskEditor.Appearance.ForeColor = NegativeStyle
                        Else
                            ' Non-negative values go back to the normal edit font colour, undoing
                            ' an earlier negative highlight.
                            Dim FontStyle As Project.ManagementData.Config.GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Edit)
                            _maskEditor.Appearance.ForeColor = FontStyle.ForeColor
                        End If
                    End If
                End If
                _maskEditor.Value = val
            Catch ex As Exception
                ' Any rejection by the mask editor becomes a WarningException naming the value,
                ' the field label and the EditAs type.
                Throw New CynoDor.Shared.Error.WarningException(String.Format(WRN_0002, val, CtlInfo.Text1, _maskEditor.EditAs.ToString))
            End Try
        ElseIf _dateEditor.IsNotNull Then
            ' An empty value clears the date editor instead of being passed in as an empty string.
            If ObjectExtensions.ConvertToString(val, "").IsEmpty Then
                val = Nothing
            End If
            Try
                _dateEditor.Value = val
            Catch ex As Exception
                ' The accepted date range is appended so the user sees the limits the value must
                ' fall within.
                Throw New CynoDor.Shared.Error.WarningException(String.Format(WRN_0002, val, CtlInfo.Text1, "gültiges Datum") & " (1.1.1753 - 31.12.9998)")
            End Try
        Else
            _textEditor.Text = ObjectExtensions.ConvertToString(val, "")
        End If
    End Sub

    Private Sub InitMaskEditor(ByVal bgColor As System.Drawing.Color)
        _maskEditor = New Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit() With {.Dock = DockStyle.Fill, .Location = New Point(0, 0), .Size = New System.Drawing.Size(304, 21)}
        _maskEditor.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Disabled
        ' A null prompt character hides placeholder characters while the field is not focused;
        ' MaskEditorEnter swaps in "_" during editing.
        _maskEditor.PromptChar = Chr(0)
        _maskEditor.Appearance.TextHAlign = Infragistics.Win.HAlign.Right
        _maskEditor.ReadOnly = IsReadOnly
        _maskEditor.DisplayStyle = GetDisplayStyle()
        _maskEditor.Appearance.BackColor = bgColor
        _maskEditor.DisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
        _maskEditor.AutoSize = False
        ' Enter/Leave handlers are attached only while the field is editable; SetIsReadOnly adds or
        ' removes them later.
        If Not _maskEditor.ReadOnly Then
            AddHandler _maskEditor.Enter, AddressOf MaskEditorEnter
            AddHandler _maskEditor.Leave, AddressOf MaskEditorLeave
        End If
        Controls.Add(_maskEditor)
    End Sub

    Private Sub InitDateEditor(ByVal bgColor As System.Drawing.Color)
        Dim minWidth As Integer = 85
        _dateEditor = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor() With {.Dock = DockStyle.Fill, .Location = New Point(0, 0), .Size = New System.Drawing.Size(304, 21)}
        _dateEditor.ReadOnly = IsReadOnly
        _dateEditor.DisplayStyle = GetDisplayStyle()
        _dateEditor.BackColor = bgColor
        _dateEditor.AutoSize = False
        ' The mask and the width below which the drop-down button is only shown when needed depend
        ' on the type. Date uses 85, DateTime 120 and Time 60.
        Select Case _colDataType
            Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Date
                _dateEditor.MaskInput = "{date}"
                minWidth = 85
            Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DateTime
                _dateEditor.MaskInput = "{date} {longtime}"
                minWidth = 120
            Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Time
                _dateEditor.MaskInput = "{longtime}"
                minWidth = 60
        End Select
        If Not _dateEditor.ReadOnly Then
            AddHandler _dateEditor.Leave, AddressOf ControlLeave
        End If
        Controls.Add(_dateEditor)
        ' The width test runs after Controls.Add, once docking can size the editor. Read-only and
        ' Time editors never show the drop-down button.
        If Not _dateEditor.ReadOnly AndAlso _colDataType <> Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Time Then
            If _dateEditor.Width <= minWidth Then
                _dateEditor.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.WhenNeeded
            End If
        Else
            _dateEditor.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        End If
    End Sub

    Private Sub InitTextEditor(ByVal bgColor As System.Drawing.Color)
        _textEditor = New CynoDor.Win.Controls.TextBox() With {.Dock = DockStyle.Fill, .Location = New Point(0, 0), .Size = New System.Drawing.Size(304, 21)}
        _textEditor.ReadOnly = IsReadOnly
        _textEditor.BackColor = bgColor
        _textEditor.AutoSize = False
        _textEditor.ShowOverflowIndicator = True
        If Not _textEditor.ReadOnly Then
            AddHandler _textEditor.Leave, AddressOf ControlLeave
        End If
        Controls.Add(_textEditor)
    End Sub

    Private Sub InitializeControl()
        Dim inputMask As String
        Dim format() As String
        Dim decPlaces As Integer
        Dim bgColor As System.Drawing.Color

        ' Read-only if the base says so or if either the KP_READONLY or the READONLY function item
        ' has any non-empty value.
        IsReadOnly = IsBaseReadonly() OrElse CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.KP_READONLY) <> "" OrElse CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.READONLY) <> ""
        bgColor = GetBgColor(IsReadOnly)
        TabStop = Not IsReadOnly

        Dim negativeStyleName As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.NEGATIVE_STYLE)
        If Not String.IsNullOrEmpty(negativeStyleName) Then
            ' A value starting with "#" is read as an HTML hex colour; anything else is looked up
            ' as a named colour.
            If negativeStyleName.StartsWithIC("#") Then
                NegativeStyle = ColorTranslator.FromHtml(negativeStyleName)
            Else
                NegativeStyle = System.Drawing.Color.FromName(negativeStyleName)
            End If
        End If

        ' A bound database column supplies the type directly. Otherwise the Format string is split
        ' at "." and its decimal part decides Integer or Decimal.
        If CtlInfo.DbSpalte <> "" Then
            _colDataType = KarteiBL.DataGis.Table(KarteiBL.DlgInfo.Tabelle).Column(CtlInfo.DbSpalte).DataTyp
        ElseIf CtlInfo.Format <> "" Then
            format = CtlInfo.Format.Split(".")
            ' Examples: a format without "." gives Integer. "{x.2}" yields "2" after removing "}",
            ' which gives Decimal. "{x.0}" gives Integer. A non-numeric part after the dot gives
            ' Decimal.
            If format.Length < 2 Then
                _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Integer
            ElseIf Not Integer.TryParse(format(1).Replace("}", ""), decPlaces) Then
                _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Decimal
            Else
                If decPlaces = 0 Then
                    _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Integer
                Else
                    _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Decimal
                End If
            End If
        Else
            _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.NotImplemented
        End If
        ' A configured input mask is fetched only for these four types; date types and everything
        ' else run with an empty mask.
        Select Case _colDataType
            Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Integer, Contracts.Gis.IGisData.ITable.IColumn.ColDataType.String, Contracts.Gis.IGisData.ITable.IColumn.ColDataType.NotValid, Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Decimal
                inputMask = KarteiBL.GetInputMask(CtlInfo).InputMask
            Case Else
                inputMask = ""
        End Select
        ' String, Integer and Decimal always get the mask editor. NotValid gets it only when a
        ' mask exists, and otherwise a right-aligned text box. Date types get the date editor, and
        ' every other type gets a text box.
        Select Case _colDataType
            Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.String, Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Integer, Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Decimal
                InitMaskEditor(bgColor)
                If _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Decimal Then
                    _maskEditor.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.DoubleUnlimited
                    ' Without a configured mask, one is built from the column's width and decimal
                    ' places. For example, width 10 and 2 places gives colWidth 10 - 3 = 7 and the
                    ' mask "{double:-7.2}".
                    If inputMask = "" Then
                        decPlaces = KarteiBL.DataGis.Table(KarteiBL.DlgInfo.Tabelle).Column(CtlInfo.DbSpalte).DecPlaces
                        Dim colWidth As Integer = KarteiBL.DataGis.Table(KarteiBL.DlgInfo.Tabelle).Column(CtlInfo.DbSpalte).Width
                        If decPlaces > 0 Then
                            colWidth -= (1 + decPlaces)
                        End If
                        inputMask = "{double:-" & colWidth.ToString & "." & decPlaces.ToString & "}"
                    End If
                    Try
                        _maskEditor.InputMask = inputMask
                    Catch ex As Exception
                        Throw New Exception(String.Format(FormatExceptionMessage, inputMask.Highlight(), CtlInfo.DbSpalte.Highlight()), ex)
                    End Try
                ElseIf _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Integer Or _colDataType = Contracts.Gis.IGisData.ITable.IColumn.ColDataType.String Then
                    ' String columns are edited with the same long-integer EditAs as Integer
                    ' columns.
                    _maskEditor.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.LongUnlimited
                    If inputMask.IsNotEmpty() Then
                        Try
                            _maskEditor.InputMask = inputMask
                        Catch ex As Exception
                            Throw New Exception(String.Format(FormatExceptionMessage, inputMask.Highlight(), CtlInfo.DbSpalte.Highlight()), ex)
                        End Try
                    End If
                End If
            Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.NotValid
                If inputMask.IsNotEmpty() Then
                    InitMaskEditor(bgColor)
                    Try
                        _maskEditor.InputMask = inputMask
                    Catch ex As Exception
                        Throw New Exception(String.Format(FormatExceptionMessage, inputMask.Highlight(), CtlInfo.DbSpalte.Highlight()), ex)
                    End Try

                    _maskEditor.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.DoubleUnlimited
                Else
                    InitTextEditor(bgColor)
                    _textEditor.TextAlign = HorizontalAlignment.Right
                End If
            Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Date, Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Time, Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DateTime
                InitDateEditor(bgColor)
            Case Else
                InitTextEditor(bgColor)
        End Select
    End Sub

    ''' <summary>
    ''' Loads the stored value for this control through BL and displays it; failures are wrapped
    ''' with CtlInfo like the constructor's.
    ''' </summary>
    Friend Overloads Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Try
            SetValue(BL.GetDataValue(CtlInfo))
        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the field through SetValue(Nothing), so a mask editor shows 0 and a date editor
    ''' becomes empty.
    ''' </summary>
    Friend Overloads Sub ResetData() Implements IDeveloperDataControl.ResetData
        Try
            SetValue(Nothing)
        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The current editor value is first checked as a primary key. On an error the user is warned
    ''' and the stored value is reloaded, which discards the input. Otherwise SetDataValue stores it
    ''' and may return an adjusted value plus an info message, and that value is displayed again.
    ''' </summary>
    Private Function CheckNewValue() As Boolean
        Dim oldValue As Object = GetValue()
        Dim errMsg As String = KarteiBL.CheckPrimaryKey(CtlInfo, oldValue)
        If Not String.IsNullOrEmpty(errMsg) Then
            MessageBox.ShowWarning(errMsg)
            InitializeData()
            Return True
        End If
        oldValue = KarteiBL.SetDataValue(CtlInfo, oldValue, errMsg)
        SetValue(oldValue)
        If errMsg IsNot Nothing AndAlso errMsg <> "" Then
            MessageBox.ShowInfo(errMsg)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Leave handler for text and date editors; exceptions are shown to the user instead of
    ''' escaping the focus change.
    ''' </summary>
    Private Sub ControlLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not CheckNewValue() Then
                CType(sender, Control).Select()
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' KarteiBL raises this for one control id at a time; only the matching control reloads its
    ''' value.
    ''' </summary>
    Private Sub RefreshData(ByVal ctlId As Long) Handles KarteiBL.RefreshData
        Try
            If CtlInfo.Id = ctlId Then
                InitializeData()
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub MaskEditorEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            _maskEditor.PromptChar = "_"
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub MaskEditorLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Validation and storing happen before the prompt character is reset, so the
            ' redisplayed value is formatted without placeholders.
            If Not CheckNewValue() Then
                CType(sender, Control).Select()
            End If
            _maskEditor.PromptChar = Chr(0)
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handlers are always removed before being re-added, so repeated calls never attach a handler
    ''' twice. A read-only field ends up with no Enter/Leave handlers and is left out of tabbing.
    ''' </summary>
    Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
        Dim bgColor As System.Drawing.Color
        IsReadOnly = value
        TabStop = Not value
        bgColor = GetBgColor(IsReadOnly)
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
