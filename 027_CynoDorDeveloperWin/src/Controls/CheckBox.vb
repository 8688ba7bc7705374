Imports Infragistics.Win.UltraWinEditors
Imports CynoDor.ApplicationInfoDev
Imports CynoDor.Fehler
Imports CynoDor.Win.Dialogs

Namespace Controls
''' <summary>
''' Klasse für das Developer-Checkbox-Control m&uuml;ssen
''' laut Pflichtenheft - FA "Developer Kanal" (Kapitel 4.9.2) folgende Eigenschaften gelten:
''' <p>        - Beim Verlassen der Checkbox muss die Datenbank aktuallisiert werden
'''            und beim Aufrufen aller anderen Formular-Elemente der aktuallisierte
'''            Wert der Checkbox angezeigt werden.</p>
''' <p>        - Beim Aufruf des Formulars soll immer der aktuellste Wert aus der
'''            Datenbank geholt werden.</p>
''' </summary>
''' <remarks></remarks>
Friend Class CheckBox
    Inherits BaseLabeled
    Implements IDeveloperDataControl


#Region "Members"

    ''' <summary>
    ''' While True, ValidateCheckState writes nothing. This keeps values set from code during load
    ''' or reset out of the database.
    ''' </summary>
    Private _isInitialisingData As Boolean = False

#End Region

    Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Zur Kapselung des Designer-generierten Codes
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            InitializeComponent()
            InitializeControl()
        Catch ex As System.Exception
            Throw (New DeveloperException(CtlInfo, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Initialisierung von Eigenschaften des Controls die über die Basisklasse hinausgehen.
    ''' Das CheckBox-Control hat nur einen Label.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeControl()
        ' Größenänderung der LabelControls gemäß des CheckBox-Controls.
        If Me.Height > 2 Then Me.Height -= 2
        Lbl1.Height = Chk1.Height
        Lbl2.Height = Chk1.Height

        ' Anfangsposition der einzelnen Controls.
        Lbl1.Top = 0
        Chk1.Top = 0
        Lbl2.Top = 0

        ' Label clicks are wired only when enabled at construction. LblClick rechecks Enabled
        ' because SetReadOnly can disable the box later.
        Chk1.Enabled = Not IsBaseReadonly()
        If Chk1.Enabled Then
            ' Ein Klick auf ein Label soll den Wert ebenfalls ändern
            AddHandler Lbl1.Click, AddressOf LblClick
            AddHandler Lbl2.Click, AddressOf LblClick
        End If

    End Sub

    Friend ReadOnly Property Checked() As Boolean
        Get
            Return Chk1.Checked
        End Get
    End Property

    Private Sub LblClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Chk1.Enabled = True Then
            Chk1.Checked = Not Chk1.Checked
        End If
    End Sub

    ''' <summary>
    ''' F&uuml;llt die Box mit Daten aus der Datenbank.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InitializeData()
        Try
            Try
                ' The Finally resets the flag even when reading or converting the value fails.
                _isInitialisingData = True
                Dim Value As String = CStr(BL.GetDataValue(CtlInfo))

                ' An empty stored value counts as unchecked. A non-Boolean string throws in CType
                ' and is shown as a message.
                If (Value <> "") Then
                    Chk1.Checked = CType(Value, Boolean)
                Else
                    Chk1.Checked = False
                End If
            Catch ex As System.Exception
                Message.Show(ex)
            End Try
        Finally
            _isInitialisingData = False
        End Try
    End Sub

    Private Sub IDeveloperDataControl_InitializeData() Implements IDeveloperDataControl.InitializeData
        Me.InitializeData()
    End Sub

    ''' <summary>
    ''' Setzt die Box auf Originalwerte zurück.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetData()
        Try
            Try
                _isInitialisingData = True
                ' Only the display is cleared. Nothing is written because the flag is set.
                Chk1.Checked = False
            Catch ex As System.Exception
                Message.Show(ex)
            End Try
        Finally
            _isInitialisingData = False
        End Try
    End Sub

    Private Sub IDeveloperDataControl_ResetData() Implements IDeveloperDataControl.ResetData
        Me.ResetData()
    End Sub

    Private Sub Chk1ValidateCheckState(ByVal sender As Object, ByVal e As Infragistics.Win.ValidateCheckStateEventArgs) Handles Chk1.ValidateCheckState
        If _isInitialisingData Then Return

        Dim fehler As String = ""
        Try
            ' Indeterminate counts as False. The value is written as "True" or "False", and the
            ' returned value decides the outcome.
            Dim setVal = (CheckState.Checked = e.NewCheckState)
            Dim responseVal As Boolean = CBool(KarteiBL.SetDataValue(CtlInfo, CStr(setVal), fehler))
            ' The new state is kept only when the stored value equals the requested one. Otherwise
            ' the opposite, previous state is restored.
            If responseVal = setVal Then
                ' Erfolreich
                If setVal Then
                    e.NewCheckState = System.Windows.Forms.CheckState.Checked
                Else
                    e.NewCheckState = System.Windows.Forms.CheckState.Unchecked
                End If
            Else
                ' Nicht erfolreich, alten Wert beibehalten
                If setVal Then
                    e.NewCheckState = System.Windows.Forms.CheckState.Unchecked
                Else
                    e.NewCheckState = System.Windows.Forms.CheckState.Checked
                End If
            End If

            ' A message from the data layer is shown whether or not the write succeeded.
            If fehler IsNot Nothing AndAlso fehler <> "" Then MessageBox.ShowInfo(fehler)
        Catch ex As System.Exception
            e.NewCheckState = Chk1.CheckState
            Message.Show(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Tritt bei neuen Datens&auml;tzen ein.
    ''' </summary>
    ''' <param name="ctlId">Id des betroffenen Steuerelements.</param>
    ''' <remarks></remarks>
    Private Sub RefreshData(ByVal ctlId As Long) Handles KarteiBL.RefreshData
        ' RefreshData reaches every control, so only the control with the matching id reloads.
        If CtlInfo.Id = ctlId Then
            InitializeData()
        End If
    End Sub

    ''' <summary>
    ''' Das Control wird readonly gesetzt. <br/>
    ''' Wert kann nur im Datenausweis geändert werden.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetIsReadOnly(ByVal value As Boolean) Handles Me.SetReadOnly
        Chk1.Enabled = Not value
    End Sub

End Class
End Namespace
