' A labeled check-style control bound to one stored Boolean value. InitializeData loads the value,
' ResetData clears it, and both set _isInitialisingData around the change and clear it in Finally
' even on error. Clicking either label toggles the button when it is enabled, and a RefreshData
' event reloads it only for this control's ID.
Imports CynoDor.Win.Dialogs

Namespace Controls
Partial Friend Class RadioButton
    Inherits BaseLabeled
    Implements IDeveloperDataControl

    Private _isInitialisingData As Boolean = False

    ''' <summary>
    ''' Cached group name, read lazily by Group.
    ''' </summary>
    Private _group As String

#Region "Initialisierung"
    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

    Private ReadOnly Property Group As String
        Get
            ' A Nothing result is not cached, so it is read again on the next access.
            If _group Is Nothing Then
                _group = CtlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.RB_GRUPPE)
            End If
            Return _group
        End Get
    End Property

    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        Try
            InitializeComponent()

            InitializeControl()
        Catch ex As Exception
            Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
        End Try

    End Sub

    Friend ReadOnly Property Checked As Boolean
        Get
            Return RadioButton1.Checked
        End Get
    End Property

    Private Sub LblClick(sender As Object, e As EventArgs)
        If RadioButton1.Enabled Then
            ' Toggling rather than setting to True lets a label click also clear the button.
            RadioButton1.Checked = Not RadioButton1.Checked
        End If
    End Sub

    Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Try
            _isInitialisingData = True
            Dim dataValue As String = BL.GetDataValue(Me.CtlInfo)
            If dataValue <> "" Then
                ' CBool needs a Boolean or numeric string; any other value throws and is shown as
                ' a message.
                RadioButton1.Checked = CBool(dataValue)
            Else
                RadioButton1.Checked = False
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        Finally
            _isInitialisingData = False
        End Try
    End Sub

    Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
        Try
            _isInitialisingData = True
            Me.RadioButton1.Checked = False
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        Finally
            _isInitialisingData = False
        End Try
    End Sub


    Private Sub InitializeControl()
        ' Shrinks the control by 2 pixels only when taller than 2, so the height never goes below
        ' zero.
        If Me.Height > 2 Then Me.Height = Me.Height - 2
        Lbl1.Height = Me.RadioButton1.Height
        Lbl2.Height = Me.RadioButton1.Height
        Lbl1.Top = 0
        Me.RadioButton1.Top = 0
        Lbl2.Top = 0
        ' Read-only controls are disabled and get no label click handlers.
        Me.RadioButton1.Enabled = Not Me.IsBaseReadonly
        If Me.RadioButton1.Enabled Then
            AddHandler Lbl1.Click, AddressOf Me.LblClick
            AddHandler Lbl2.Click, AddressOf Me.LblClick
        End If
    End Sub

    Public Sub RefreshData(ctlID As Long) Handles KarteiBL.RefreshData
        ' The event reaches every listening control; only the one with this ID reloads.
        If CtlInfo.Id = ctlID Then
            Me.InitializeData()
        End If
    End Sub

End Class
End Namespace
