' Presents one radio button between two labels as a data control whose checked state comes from a
' business-layer string. The constructor sizes the parts and, unless the base is read-only, lets
' label clicks toggle the button. InitializeData and ResetData set Checked while
' _isInitialisingData is raised, and RefreshData from KarteiBL reloads the value when the control
' id matches.
Imports CynoDor.Fehler
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinTabControl
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Contracts.Developer

Namespace Win.Controls
    Friend Class RadioButton
        Inherits BaseLabeled
        Implements IDeveloperDataControl

        Private _isInitialisingData As Boolean = False

        Public Sub New()
            InitializeComponent()
        End Sub

        Private _group As String
        ''' <summary>
        ''' Read from the control info on first use and cached; a Nothing result is looked up again
        ''' on the next call.
        ''' </summary>
        Private ReadOnly Property Group() As String
            Get
                If _group Is Nothing Then
                    _group = Me.CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.GroupId)
                End If
                Return _group
            End Get
        End Property
#Region "Implements ButtonControl"
        Public Sub New(ByVal ctlInfo As GcfControlInfo,
                        ByVal karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL)
            Try
                InitializeComponent()
                InitializeControl()
            Catch exp As Exception
                Throw New DeveloperException(Me.CtlInfo, exp)
            End Try
        End Sub

        Private Sub InitializeControl()
            ' The control shrinks by 2 pixels when it is taller than 2, and both labels take the
            ' button's height at the top so all three line up.
            If Me.Height > 2 Then
                Me.Height -= 2
            End If
            Me.Lbl1.Height = Me.RadioButton1.Height
            Me.Lbl2.Height = Me.RadioButton1.Height
            Me.Lbl1.Top = 0
            Me.RadioButton1.Top = 0
            Me.Lbl2.Top = 0

            Me.RadioButton1.Enabled = Not IsBaseReadonly()
            If Me.RadioButton1.Enabled Then
                AddHandler Lbl1.Click, AddressOf LblClick
                AddHandler Lbl2.Click, AddressOf LblClick
            End If
        End Sub

#End Region

        Friend ReadOnly Property Checked() As Boolean
            Get
                Return Me.RadioButton1.Checked
            End Get
        End Property

        Private Sub LblClick(ByVal sender As Object, ByVal e As EventArgs)
            If Me.RadioButton1.Enabled Then
                ' Clicking a label inverts the state, so a second click on a label unchecks the
                ' button.
                Me.RadioButton1.Checked = Not Me.RadioButton1.Checked
            End If
        End Sub
#Region "Implements IDeveloperDataControl"
        Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
            Try
                _isInitialisingData = True

                ' An empty or Nothing value means unchecked; otherwise CBool parses text such as
                ' "True" or "0", and unparsable text throws before any assignment, so the state
                ' stays as it was and the error is shown.
                Dim checkedValue As String = CType(BL.GetDataValue(Me.CtlInfo), String)
                If checkedValue <> "" Then
                    Me.RadioButton1.Checked = CBool(checkedValue)
                Else
                    Me.RadioButton1.Checked = False
                End If

            Catch exp As Exception
                Info.Message.Show(exp)
            Finally
                _isInitialisingData = False
            End Try
        End Sub

        Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
            Try
                _isInitialisingData = True
                Me.RadioButton1.Checked = False
            Catch exp As Exception
                Info.Message.Show(exp)
            Finally
                _isInitialisingData = False
            End Try
        End Sub
#End Region

        Public Sub RefreshData(ByVal ctlID As Long) Handles KarteiBL.RefreshData
            If Me.CtlInfo.Id = ctlID Then
                InitializeData()
            End If
        End Sub
    End Class
End Namespace
