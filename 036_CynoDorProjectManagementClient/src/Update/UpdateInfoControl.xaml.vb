' A WPF control binds itself to an update-info view model and passes the model's close and
' close-lock events on to its host. It maps the model's wait lock to a wait cursor and to the
' CanClose flag. A dependency property descriptor watches the ItemsSource of InfoList. Once a
' non-empty collection arrives whose first item is not used as a message, the view model is told
' to finish loading. The watcher is attached in the constructor, removed on Unloaded, and attached
' again on Loaded.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.Idioms.Validation
Imports CynoDor.Project.Management.Client.Update.ViewModel
Imports CynoDor.UpdateBaseLib.ViewModel

Namespace Update
  Partial Public Class UpdateInfoControl
    Inherits BaseManagementControl


    Public Event DoCloseWindow()
    Public Sub Refresh()
      Me.ViewModel.Refresh()
    End Sub

    Public Event DoLockClosingForm()
    Public Event DoUnlockClosingForm()
    ''' <summary>
    ''' Starts as True, and only the view model's lock and unlock-window events change it.
    ''' </summary>
    Private _CanClose As Boolean = True
    Public Overrides ReadOnly Property CanClose As Boolean
      Get
        Return _CanClose
      End Get
    End Property
    Private _ItemsSourceDescriptor As System.ComponentModel.DependencyPropertyDescriptor
    Private _ViewModel As UpdateInfoControlModel
    ''' <summary>
    ''' The model is created on first access, so the constructor's binding and handlers all share
    ''' one instance.
    ''' </summary>
    Private ReadOnly Property ViewModel As UpdateInfoControlModel
      Get
        If _ViewModel Is Nothing Then
          _ViewModel = New UpdateInfoControlModel()
        End If
        Return _ViewModel
      End Get
    End Property
    Public Sub New()
      InitializeComponent()
      Try
        Me.DataContext = Me.ViewModel
        AddHandler ViewModel.DoCloseWindow, AddressOf viewmodel_DoCloseWindow
        AddHandler ViewModel.DoLockWindowForWait, AddressOf viewmodel_DoLockWindowForWait
        AddHandler ViewModel.DoUnlockWindow, AddressOf viewmodel_DoUnlockWindow
        AddHandler ViewModel.DoLockClosingForm, AddressOf viewmodel_DoLockClosingForm
        AddHandler ViewModel.DoUnlockClosingForm, AddressOf viewmodel_DoUnLockClosingForm

        Dim descriptor As System.ComponentModel.DependencyPropertyDescriptor = System.ComponentModel.DependencyPropertyDescriptor.FromProperty(ItemsControl.ItemsSourceProperty, GetType(ListView))
        _ItemsSourceDescriptor = descriptor
        ' If no descriptor is returned, the Loaded and Unloaded handlers are not attached either,
        ' since both use it.
        If Not IsNothing(descriptor) Then
          descriptor.AddValueChanged(InfoList, AddressOf Listview_ItemsSourceChanged)
          AddHandler Me.Loaded, AddressOf UpdateInfoControl_Loaded
          AddHandler Me.Unloaded, AddressOf UpdateInfoControl_Unloaded
        End If

      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

    Private Sub UpdateInfoControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
      ' The constructor has already attached the handler, so removing it first keeps a single
      ' subscription on the first Loaded and on any repeated Loaded.
      _ItemsSourceDescriptor.RemoveValueChanged(InfoList, AddressOf Listview_ItemsSourceChanged)
      _ItemsSourceDescriptor.AddValueChanged(InfoList, AddressOf Listview_ItemsSourceChanged)
      ' A source set while the control was unloaded is taken up now.
      Listview_ItemsSourceChanged(InfoList, EventArgs.Empty)
    End Sub

    Private Sub UpdateInfoControl_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs)
      _ItemsSourceDescriptor.RemoveValueChanged(InfoList, AddressOf Listview_ItemsSourceChanged)
    End Sub

    Private Sub Listview_ItemsSourceChanged(sender As Object, args As EventArgs)
      If Not IsNothing(Me.InfoList.ItemsSource) Then
        Dim updateinfos As UpdateInfoModelCollection = TryCast(Me.InfoList.ItemsSource, UpdateInfoModelCollection)
        ' A collection of three items whose first item has IsUsedAsMessage False finishes loading.
        ' An empty collection, a single message item, or a source of another type does not.
        If Not IsNothing(updateinfos) AndAlso updateinfos.Count > 0 AndAlso Not updateinfos(0).IsUsedAsMessage Then
          'Erst nachdem das Items Source gefüllt ist kann das Datum sortiert werden. 
          'Andernfalls timed out die Seite ... 
          ViewModel.FinishUpdateInfosLoading()
        End If
      End If
    End Sub

    Private Sub viewmodel_DoCloseWindow()
      RaiseEvent DoCloseWindow()
    End Sub

    Private Sub viewmodel_DoLockWindowForWait()
      ' This sets the Windows Forms cursor rather than the WPF cursor, and it also makes CanClose
      ' report False until the unlock event arrives.
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
      _CanClose = False

    End Sub
    Private Sub viewmodel_DoUnlockWindow()
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
      _CanClose = True

    End Sub

    Private Sub viewmodel_DoLockClosingForm()
      RaiseEvent DoLockClosingForm()
    End Sub

    Private Sub viewmodel_DoUnLockClosingForm()
      RaiseEvent DoUnlockClosingForm()
    End Sub


    ''' <summary>
    ''' Every check is undone at once, so the box never stays checked.
    ''' </summary>
    Private Sub CheckBox_Checked(sender As Object, e As EventArgs)
      Dim checkbox As CheckBox = TryCast(sender, CheckBox)
      checkbox.IsChecked = False
    End Sub
  End Class

End Namespace
