' BrowseBox is a WPF user control that holds a file or folder path in a text box, with a button
' that opens a dialog to pick one. FileName is the central dependency property: a change to it is
' copied into TextBox1, and text the user types is written back to it when the control loses
' focus. The button dispatches on Type to an open-file, save-file or folder dialog. Each dialog is
' seeded from FileName, InitialDirectory, Filter and Title, and it writes the chosen path back to
' FileName only when the user confirms.
Imports System.Windows
Imports Microsoft.Win32
Imports CynoDor.Project.Management.Client.Fehler


Namespace Controls
Partial Public Class BrowseBox

    Public Sub New()
        InitializeComponent()
        ' Bindings inside the grid resolve against the control's own properties, while the
        ' DataContext inherited by the control from outside stays untouched.
        mainGrd.DataContext = Me
    End Sub

#Region "DependencyProperties: FileName"

    ''' <summary>
    ''' The default is an empty string. A binding is two-way unless stated otherwise, animation is
    ''' prohibited, and a change is pushed to the bound source at once rather than on focus loss.
    ''' </summary>
    Public Shared ReadOnly FileNameProperty As DependencyProperty = DependencyProperty.Register("FileName", GetType(String), GetType(BrowseBox),
        New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
        New PropertyChangedCallback(AddressOf OnFileNameChanged), Nothing, True, System.Windows.Data.UpdateSourceTrigger.PropertyChanged))


    Public Property FileName() As String
        Get
            Return Me.GetValue(FileNameProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(FileNameProperty, value)
        End Set
    End Property

    Private Shared Sub OnFileNameChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim box As BrowseBox = TryCast(d, BrowseBox)

        If box IsNot Nothing Then
            ' Removing before adding keeps a single LostFocus subscription however often FileName
            ' changes; the handler is attached here, on a property change, not in the constructor.
            RemoveHandler box.LostFocus, AddressOf HandleLostFocus
            box.TextBox1.Text = box.FileName
            AddHandler box.LostFocus, AddressOf HandleLostFocus
        End If
    End Sub

    Private Shared Sub HandleLostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim box As BrowseBox = TryCast(sender, BrowseBox)

        If box IsNot Nothing Then
            ' Assigning an unchanged string does not raise OnFileNameChanged again, so this round
            ' trip does not loop.
            box.FileName = box.TextBox1.Text
        End If
    End Sub

#End Region

#Region "DependencyProperties: Type, InitialDirectory, Filter, Title"

    ''' <summary>
    ''' With no metadata, Type defaults to 0, which is OpenFile.
    ''' </summary>
    Public Shared ReadOnly TypeProperty As DependencyProperty = DependencyProperty.Register("Type", GetType(BrowseTypeEnum), GetType(BrowseBox))

    Public Shared ReadOnly InitialDirectoryProperty As DependencyProperty = DependencyProperty.Register("InitialDirectory", GetType(String), GetType(BrowseBox))

    Public Shared ReadOnly FilterProperty As DependencyProperty = DependencyProperty.Register("Filter", GetType(String), GetType(BrowseBox))

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(BrowseBox))

    Public Enum BrowseTypeEnum
        OpenFile = 0
        SaveFile = 1
        BrowseDirectory = 2
    End Enum

    Public Property Type() As BrowseTypeEnum
        Get
            Return Me.GetValue(TypeProperty)
        End Get
        Set(ByVal value As BrowseTypeEnum)
            Me.SetValue(TypeProperty, value)
        End Set
    End Property

    Public Property InitialDirectory() As String
        Get
            Return Me.GetValue(InitialDirectoryProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(InitialDirectoryProperty, value)
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return Me.GetValue(FilterProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(FilterProperty, value)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return Me.GetValue(TitleProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(TitleProperty, value)
        End Set
    End Property

#End Region

#Region "Browse Command"

    ''' <summary>
    ''' Any exception from the dialog branches is passed to Message.Show instead of leaving the
    ''' click handler.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            ExecuteBrowseCommand()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub ExecuteBrowseCommand()
        Select Case Type
            Case BrowseTypeEnum.OpenFile
                ExecuteOpenFileDialog()
            Case BrowseTypeEnum.SaveFile
                ExecuteSaveFileDialog()
            Case BrowseTypeEnum.BrowseDirectory
                ExecuteBrowseDirectory()
            ' A Type value outside the enum, such as one cast from 5, falls back to the open-file
            ' dialog.
            Case Else
                ExecuteOpenFileDialog()
        End Select
    End Sub

    Private Sub ExecuteOpenFileDialog()
        Dim dlg As New OpenFileDialog() With {
            .InitialDirectory = InitialDirectory
        }

        Dim subPath As String
        If IO.File.Exists(FileName) Then
            dlg.FileName = FileName
        ElseIf Not String.IsNullOrEmpty(FileName) AndAlso IO.Directory.Exists(InitialDirectory) Then
            subPath = IO.Path.Combine(InitialDirectory, FileName)
            If IO.File.Exists(subPath) = True Then
                dlg.FileName = subPath
            End If
        End If

        dlg.Filter = Filter
        dlg.Title = Title

        Dim result? As Boolean = dlg.ShowDialog()

        ' ShowDialog returns a nullable Boolean; False or Nothing means cancel and leaves FileName
        ' as it was.
        If result = True Then
            FileName = dlg.FileName
        End If
    End Sub

    Private Sub ExecuteSaveFileDialog()
        Dim dlg As New SaveFileDialog() With {
            .InitialDirectory = InitialDirectory
        }

        ' Unlike the open dialog, the name is passed on even if no such file exists yet.
        If Not String.IsNullOrEmpty(FileName) Then
            dlg.FileName = FileName
        End If
        dlg.Filter = Filter
        dlg.Title = Title

        Dim result? As Boolean = dlg.ShowDialog()

        If result = True Then
            FileName = dlg.FileName
        End If
    End Sub

    Private Sub ExecuteBrowseDirectory()
        ' The WinForms dialog is disposable, hence Using; Title serves as its description text.
        Using dlg As New Forms.FolderBrowserDialog()
            dlg.Description = Title
            If Not String.IsNullOrEmpty(FileName) Then
                dlg.SelectedPath = FileName
            End If

            Dim dlgResult As Forms.DialogResult = dlg.ShowDialog()

            If dlgResult = Forms.DialogResult.OK Then
                FileName = dlg.SelectedPath
            End If
        End Using
    End Sub

#End Region
End Class
End Namespace
