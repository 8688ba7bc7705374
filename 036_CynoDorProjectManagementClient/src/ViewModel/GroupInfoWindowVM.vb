' Shows a group management control, built for the given group IDs and set to read-only, as the
' window's content. The control's status messages are passed into StatusBarLabelCustom, whose
' setter raises a change notification so a bound status line updates.
Namespace ViewModel
Public Class GroupInfoWindowVM
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase

#Region "Felder"
    Private _statusBarLabelCustom As String
#End Region

#Region "Eigenschaften"
    Public ReadOnly Property ContentData As BaseManagementControl
#End Region

#Region "Konstruktor"
    Sub New(ByVal openGroups As List(Of Guid))
        MyBase.New()

        Dim control As New CynoDor.Project.Management.Client.GroupManagement.GroupManagementControl(openGroups)
        AddHandler control.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
        ' _ContentData is the backing field VB creates for the read-only auto property
        ' ContentData, so it can only be set inside the class.
        _ContentData = control
        control.IsReadonlyControl = True
    End Sub
#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' Die angepasste Statuszeile
    ''' </summary>
    Public Property StatusBarLabelCustom As String
        Get
            Return _statusBarLabelCustom
        End Get
        Set(ByVal value As String)
            _statusBarLabelCustom = value
            RaisePropertyChanged("StatusBarLabelCustom")
        End Set
    End Property
#End Region

#Region "Methoden"
    Private Sub SetCustomStatusBarLabel(ByVal text As String)
        StatusBarLabelCustom = text
    End Sub
#End Region
End Class
End Namespace
