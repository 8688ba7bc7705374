' Check box with two labels that mirrors a Boolean data value: InitializeData loads it, and each
' user change is written back through KarteiBL.SetDataValue before the new state is accepted.
' _isInitialisingData is raised while the control sets the state itself so those changes are not
' written back. RefreshData reloads when the business layer signals this control's ID.
Imports CynoDor.Fehler
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Extensions
Imports CynoDor.Contracts.Developer
Imports CynoDor.Win.Dialogs

Namespace Win.Controls


Friend Class CheckBox
    Inherits BaseLabeled
    Implements IDeveloperDataControl


#Region "Private Fields"

    ''' <summary>
    ''' True only inside InitializeData and ResetData; makes Chk1ValidateCheckState skip the
    ''' write-back.
    ''' </summary>
    Private _isInitialisingData As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        Try
            'Dieser Aufruf ist für Windows Form-Designer erforderlich.
            InitializeComponent()

            'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            InitializeControl()

        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try

    End Sub


#End Region

#Region "Public Properties"

    Friend ReadOnly Property Checked() As Boolean
        Get

            Return Me.Chk1.Checked

        End Get
    End Property

#End Region

#Region "Private Methods"

    Private Sub InitializeControl()
        ' Shrinks the control by two pixels and aligns both labels with the check box's height and
        ' top edge.
        If Me.Height > 2 Then
            Me.Height = Me.Height - 2
        End If

        Me.Lbl1.Height = Chk1.Height
        Me.Lbl2.Height = Chk1.Height

        Me.Lbl1.Top = 0
        Me.Chk1.Top = 0
        Me.Lbl2.Top = 0

        Me.Chk1.Enabled = Not IsBaseReadonly()

        ' Label clicks toggle the box; LblClick checks Enabled again because SetIsReadOnly can
        ' disable it later.
        If Me.Chk1.Enabled Then
            AddHandler Lbl1.Click, AddressOf LblClick
            AddHandler Lbl2.Click, AddressOf LblClick
        End If

    End Sub

    Private Sub LblClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Me.Chk1.Enabled Then Me.Chk1.Checked = Not Me.Chk1.Checked

    End Sub

#End Region

#Region "Friend Methods"

    Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Try
            _isInitialisingData = True

            Dim dbValue As String = CStr(BL.GetDataValue(CtlInfo))

            ' An empty value means unchecked; text CBool cannot convert raises an error that is
            ' shown, and Finally still clears the flag.
            If dbValue <> "" Then
                Chk1.Checked = CBool(dbValue)
            Else
                Chk1.Checked = False
            End If

        Catch ex As Exception
            Info.Message.Show(ex)

        Finally
            _isInitialisingData = False
        End Try
    End Sub

    Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
        Try
            _isInitialisingData = True
            Chk1.Checked = False
        Catch ex As Exception
            Info.Message.Show(ex)

        Finally
            _isInitialisingData = False
        End Try
    End Sub

#End Region


    Private Sub Chk1ValidateCheckState(ByVal sender As System.Object, ByVal e As Infragistics.Win.ValidateCheckStateEventArgs) Handles Chk1.ValidateCheckState

        If _isInitialisingData Then Exit Sub
        Dim errMsg As String = ""

        Try
            ' The requested state is kept only if SetDataValue returns that same value; otherwise
            ' the opposite is set, so the box stays as it was. E.g. checking while SetDataValue
            ' returns "False" leaves it unchecked.
            Dim isNowChecked As Boolean = (e.NewCheckState = CheckState.Checked)

            If CBool(Me.KarteiBL.SetDataValue(CtlInfo, CStr(isNowChecked), errMsg)) = isNowChecked Then
                If isNowChecked Then
                    e.NewCheckState = CheckState.Checked
                Else
                    e.NewCheckState = CheckState.Unchecked
                End If
            Else
                If Not isNowChecked Then
                    e.NewCheckState = CheckState.Checked
                Else
                    e.NewCheckState = CheckState.Unchecked
                End If
            End If

            ' Any message from SetDataValue is shown, even when the value was accepted.
            If errMsg IsNot Nothing AndAlso errMsg <> "" Then MessageBox.ShowInfo(errMsg)

        Catch ex As Exception
            ' On error the current state is kept.
            e.NewCheckState = Chk1.CheckState
            Info.Message.Show(ex)

        Finally
        End Try
    End Sub

#Region "Public Methods"

    Private Sub RefreshData(ByVal ctlId As Long) Handles KarteiBL.RefreshData

        ' The event carries a control ID; only the matching control reloads.
        If CtlInfo.Id = ctlId Then
            InitializeData()
        End If

    End Sub

#End Region

#Region "Property Overrides"

    Private Sub SetIsReadOnly(value As Boolean) Handles MyBase.SetReadOnly
        Chk1.Enabled = Not value
    End Sub

#End Region

End Class
End Namespace
