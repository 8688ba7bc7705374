' Code-behind for a WPF control that creates its own AccessRightsLinkedUserVM on first use, makes
' it the DataContext, and forwards two inputs to it. Tree selection in tvAuthorization goes to
' SelectedAuthorizationTreeViewItem. The bindable CurrentMacro dependency property is copied into
' the view model's MacroVM whenever the binding changes it. Both paths catch exceptions and show
' them through Fehler.Message.Show.
Imports System
Imports System.Windows

Imports CynoDor.Project.Management.Shared.Types
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel

Namespace Manager
Partial Public Class AccessRightsLinkedUser

    ''' <summary>
    ''' Created lazily by the ViewModel getter, which the constructor reaches when it assigns
    ''' DataContext.
    ''' </summary>
    Private mViewModel As AccessRightsLinkedUserVM
    Private ReadOnly Property ViewModel As AccessRightsLinkedUserVM
        Get
            If (mViewModel Is Nothing) Then
                mViewModel = New AccessRightsLinkedUserVM()
            End If
            Return mViewModel
        End Get
    End Property


    Public Sub New()
        InitializeComponent()
        DataContext = ViewModel
    End Sub


    Private Sub tvAuthorization_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles tvAuthorization.SelectedItemChanged
        Try
            Dim tree = DirectCast(sender, System.Windows.Controls.TreeView)
            ' DirectCast throws if the selected node is not a TreeViewItemViewModel, and the
            ' exception goes to the catch block; an empty selection passes Nothing on.
            Dim tvItem = DirectCast(tree.SelectedItem, TreeViewItemViewModel)
            ViewModel.SelectedAuthorizationTreeViewItem = tvItem
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub


#Region "Abhängigkeitseigenschaft: CurrentMacro"
    Public Property CurrentMacro() As MacroVM
        Get
            If (Me.GetValue(CurrentMacroProperty) IsNot Nothing) = True Then
                Return CType(Me.GetValue(CurrentMacroProperty), MacroVM)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As MacroVM)
            Me.SetValue(CurrentMacroProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Binds two-way by default and pushes back on every change
    ''' (UpdateSourceTrigger.PropertyChanged); the True argument prohibits animation.
    ''' </summary>
    Public Shared ReadOnly CurrentMacroProperty As DependencyProperty =
          DependencyProperty.Register("CurrentMacro",
            GetType(MacroVM),
            GetType(AccessRightsLinkedUser),
            New FrameworkPropertyMetadata(Nothing,
            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, New PropertyChangedCallback(AddressOf CurrentMacroChanged), Nothing, True, System.Windows.Data.UpdateSourceTrigger.PropertyChanged))

    Private Shared Sub CurrentMacroChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Try

            Dim c = TryCast(d, AccessRightsLinkedUser)

            ' Changes that arrive while the control is not Visible are dropped, so the view model
            ' keeps its previous macro until CurrentMacro changes again while visible.
            If Not c.Visibility = System.Windows.Visibility.Visible Then
                Exit Sub
            End If

            If c Is Nothing Then
                Exit Sub
            End If

            c.ViewModel.MacroVM = c.CurrentMacro
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

#End Region


End Class
End Namespace
