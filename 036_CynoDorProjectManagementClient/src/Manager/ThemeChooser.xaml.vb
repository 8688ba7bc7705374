' Window bound to a lazily created ThemeChooserVM; the button handler sets DialogResult to True,
' which closes a window shown with ShowDialog and makes that call return True.
Imports CynoDor.Project.Management.Client.Manager.ViewModel

Namespace Manager
''' <summary>
''' Interaction logic for ThemeChooser.xaml
''' </summary>
Public Class ThemeChooser
    Inherits Window

    Private mViewModel As ThemeChooserVM
    Public ReadOnly Property ViewModel As ThemeChooserVM
        Get
            If mViewModel Is Nothing
                mViewModel = New ThemeChooserVM
            End If
            Return mViewModel
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        DataContext = ViewModel
    End Sub

    Private Sub ButtonBase_OnClick(sender As Object, e As RoutedEventArgs)
        DialogResult = True
    End Sub
End Class
End Namespace
