' Lets the user pick an icon from resource files, with one tab per ResourceFile. Each tab loads
' its file as a module, enumerates resource names of type 2 and turns every numeric ID with a
' readable bitmap into a button. A click travels from ResourceButton through the tab's
' IconSelected event to the window. The window then stores the ID and file, sets DialogResult to
' True and closes. Callers read IconID and DllFileName after the dialog returns. The file list and
' each tab's button list are built lazily on first access and then kept.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls

Namespace Windows

    Public Class IconChooserWindow

        ''' <summary>
        ''' DllFileName and IconMaxWidth must be set before RefreshTabItems, because the lazy
        ''' ResourceFiles getter reads DllFileName and every tab reads IconMaxWidth.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal iconMaxWidth As Integer)

            InitializeComponent()

            Try

                Me.DllFileName = fileName
                Me.IconMaxWidth = iconMaxWidth
                RefreshTabItems()
            Catch ex As Exception
                CynoDor.Wpf.Fehler.Message.Show(ex)
            End Try


        End Sub

        ''' <summary>
        ''' Icon-ID der in der Ressourcendatei ausgewählten Grafik. 
        ''' </summary>
        Public Property IconID As String

        ''' <summary>
        ''' Dateiname der Ressourcendatei, aus der ein Icon ausgewählt werden kann. 
        ''' </summary>
        Public Property DllFileName As String

        Private Property IconMaxWidth As Integer

        Private mResourceFiles As List(Of IconChooserWindow.ResourceFile)
        ''' <summary>
        ''' The list is built lazily, once. An empty DllFileName falls back to CynoDor32.dll in the
        ''' application directory. If that file is missing, the list stays empty and no tabs are
        ''' shown.
        ''' </summary>
        Public Property ResourceFiles As List(Of IconChooserWindow.ResourceFile)
            Get
                If mResourceFiles Is Nothing Then
                    mResourceFiles = New List(Of IconChooserWindow.ResourceFile)
                    If String.IsNullOrEmpty(Me.DllFileName) = True Then
                        Dim fn As String = Path.Combine(My.Application.Info.DirectoryPath, "CynoDor32.dll")
                        If File.Exists(fn) = True Then
                            mResourceFiles.Add(New IconChooserWindow.ResourceFile() With {.FileName = fn, .Title = "CynoDor"})
                        End If
                    Else
                        ' A given file is added without an existence check; a missing file still
                        ' gets a tab, which just shows no buttons.
                        mResourceFiles.Add(New IconChooserWindow.ResourceFile() With {.FileName = Me.DllFileName})
                    End If
                End If

                Return mResourceFiles
            End Get
            Set(value As List(Of IconChooserWindow.ResourceFile))
                ' Tabs are built only in the constructor, so assigning a list afterwards does not
                ' change what is shown.
                mResourceFiles = value
            End Set
        End Property


        Private Sub RefreshTabItems()

            ' Each tab's IconSelected is wired to the window, so a click in any tab ends the
            ' dialog.
            For Each resFile As IconChooserWindow.ResourceFile In Me.ResourceFiles
                Dim tbItem As New IconChooserWindow.TabItemIcons(resFile, Me.IconMaxWidth)
                AddHandler tbItem.IconSelected, AddressOf TabItemIcons_IconSelected
                Me.TabControl1.Items.Add(tbItem)
            Next

        End Sub

        ''' <summary>
        ''' DllFileName is overwritten with the clicked button's file, which in the fallback case
        ''' becomes the full path of the default file. Setting DialogResult only works if the window
        ''' was opened with ShowDialog; otherwise WPF throws and the error message is shown.
        ''' </summary>
        Private Sub TabItemIcons_IconSelected(iconID As String, fileName As String)

            Try
                Me.IconID = iconID
                Me.DllFileName = fileName
                Me.DialogResult = True
                Me.Close()
            Catch ex As Exception
                CynoDor.Wpf.Fehler.Message.Show(ex)
            End Try

        End Sub


        Public Class ResourceFile

            Private mTitle As String
            ''' <summary>
            ''' Überschrift. Wird als Header verwendet. 
            ''' </summary>
            Public Property Title As String
                Get
                    ' With no title set, the file name without folder and extension is used and
                    ' cached; for example, a FileName ending in icons.dll gives the header icons.
                    ' For a missing file the title stays empty.
                    If String.IsNullOrEmpty(mTitle) = True AndAlso File.Exists(Me.FileName) = True Then
                        mTitle = Path.GetFileNameWithoutExtension(Me.FileName)
                    End If
                    Return mTitle
                End Get
                Set(value As String)
                    mTitle = value
                End Set
            End Property

            ''' <summary>
            ''' Vollständiger Pfadname der DLL-Datei.
            ''' </summary>
            Public Property FileName As String

        End Class


        Private Class TabItemIcons
            Inherits TabItem

            Public Event IconSelected(iconID As String, fileName As String)

            Public Sub New(ByVal resourceFile As IconChooserWindow.ResourceFile, ByVal iconMaxWidth As Integer)

                Try
                    Me.ResourceFile = resourceFile
                    Me.IconMaxWidth = iconMaxWidth
                    ' The header is set before RefreshItems, so a failure while loading icons
                    ' still leaves a titled tab and is shown instead of stopping the window.
                    Me.Header = Me.ResourceFile.Title
                    RefreshItems()
                Catch ex As Exception
                    CynoDor.Wpf.Fehler.Message.Show(ex)
                End Try

            End Sub

            Private Property IconMaxWidth As Integer

            Private Property ResourceFile As IconChooserWindow.ResourceFile

            Private mPanel As WrapPanel
            Private ReadOnly Property Panel As WrapPanel
                Get
                    ' The panel is created on first use and made the tab's content at the same
                    ' moment.
                    If mPanel Is Nothing Then
                        mPanel = New WrapPanel()
                        Me.Content = mPanel
                    End If
                    Return mPanel
                End Get
            End Property

            Private Sub RefreshItems()

                Dim dllIcons As New APIDllIconName(Me.ResourceFile.FileName, Me.IconMaxWidth)
                For Each btn As ResourceButton In dllIcons.Icons
                    AddHandler btn.Click, AddressOf ResourceButton_Click
                    Me.Panel.Children.Add(btn)
                Next

            End Sub

            Private Sub ResourceButton_Click(sender As Object, e As RoutedEventArgs)

                Try
                    Dim btn As ResourceButton = CType(sender, ResourceButton)
                    RaiseEvent IconSelected(btn.IconID, btn.FileName)
                Catch ex As Exception
                    CynoDor.Wpf.Fehler.Message.Show(ex)
                End Try

            End Sub


            Private Class ResourceButton
                Inherits Button

                Public Sub New(ByVal image As System.Windows.Controls.Image, ByVal iconID As String, ByVal fileName As String)
                    ' The size is fixed at 24 by 24 whatever IconMaxWidth is; the image inside
                    ' keeps its own pixel size because Stretch is None.
                    Dim size As Double = 24
                    Me.Width = size
                    Me.Height = size
                    Me.Content = image
                    Me.IconID = iconID
                    Me.FileName = fileName
                End Sub

                Public Property IconID As String

                Public Property FileName As String

            End Class


            Private Class APIDllIconName

                ''' <summary>
                ''' The two overloads of the same entry point differ only in passing the resource
                ''' type as a number or a string; RefreshIcons uses the numeric one.
                ''' </summary>
                <DllImport("kernel32.dll", EntryPoint:="EnumResourceNamesW", CharSet:=CharSet.Unicode, SetLastError:=True)>
                Private Shared Function EnumResourceNames(ByVal hModule As IntPtr, ByVal lpszType As Integer, ByVal lpEnumFunc As EnumResNameProcDelegate, ByVal lParam As IntPtr) As Integer
                End Function

                <DllImport("kernel32.dll", EntryPoint:="EnumResourceNamesW", CharSet:=CharSet.Unicode, SetLastError:=True)>
                Private Shared Function EnumResourceNames(ByVal hModule As IntPtr, ByVal lpszType As String, ByVal lpEnumFunc As EnumResNameProcDelegate, ByVal lParam As IntPtr) As Boolean
                End Function

                <DllImport("kernel32.dll", EntryPoint:="LoadLibraryEx", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function LoadLibraryEx(ByVal lpFileName As String, ByVal hFile As IntPtr, ByVal dwFlags As UInteger) As IntPtr
                End Function

                Private Declare Auto Function LoadLibrary Lib "kernel32" (ByVal lpFileName As String) As IntPtr

                Private Declare Function FreeLibrary Lib "kernel32" (ByVal hModule As IntPtr) As Boolean

                Public Sub New(ByVal fileName As String, ByVal iconMaxWidth As Integer)
                    Me.FileName = fileName
                    Me.IconMaxWidth = iconMaxWidth
                End Sub

                Public Property FileName As String

                Private Property IconMaxWidth As Integer

                Private mIcons As List(Of ResourceButton)
                Public ReadOnly Property Icons As List(Of ResourceButton)
                    Get
                        ' The list is assigned before RefreshIcons runs, because AddButton appends
                        ' through this same property and would otherwise start a new load for each
                        ' icon.
                        If mIcons Is Nothing Then
                            mIcons = New List(Of ResourceButton)
                            RefreshIcons()
                        End If
                        Return mIcons
                    End Get
                End Property

                Private Sub RefreshIcons()

                    ' A zero handle, for example for a file that does not exist, skips enumeration
                    ' and leaves the list empty.
                    Dim hModule As IntPtr = LoadLibraryEx(Me.FileName, CType(0, IntPtr), 2)
                    If Not hModule.Equals(IntPtr.Zero) Then
                        ' The callback runs inside this call once per resource name, so all
                        ' buttons exist before FreeLibrary releases the module.
                        EnumResourceNames(hModule, 2, New EnumResNameProcDelegate(AddressOf EnumResNameProc), IntPtr.Zero)
                        FreeLibrary(hModule)
                    End If

                End Sub

                Private Function EnumResNameProc(ByVal hModule As IntPtr, ByVal lpszType As IntPtr, ByVal lpszName As IntPtr, ByVal lParam As IntPtr) As Boolean
                    ' One failing resource does not stop the enumeration, and returning True asks
                    ' for the next name.
                    On Error Resume Next
                    Dim resName As String
                    ' Name values up to 65535 are taken as numeric IDs and turned into decimal
                    ' text. Larger values are read as a pointer to a UTF-16 name.
                    If (lpszName.ToInt64() >> 16) <> 0 Then
                        resName = Marshal.PtrToStringUni(lpszName)
                    Else
                        resName = lpszName.ToString()
                    End If
                    Dim i As Integer
                    ' Only names that parse as integers get a button. ID 101 gives the text 101
                    ' and AddButton(101), and a string name reading 42 also counts as 42, while a
                    ' name such as ICON_A is skipped.
                    If Integer.TryParse(resName, i) Then
                        AddButton(CInt(resName))
                    End If
                    Return True
                End Function

                Private Sub AddButton(ByVal iconID As Integer)

                    ' A Nothing bitmap means the ID could not be loaded, and no button is added.
                    Dim bmp As System.Drawing.Bitmap = CynoDor.Wpf.Controls.IconChooser.GetResourceBitmap(Me.FileName, iconID, Me.IconMaxWidth)
                    If bmp IsNot Nothing Then
                        Dim wpfImg As New CynoDor.Wpf.Images.WpfImage()
                        wpfImg.DrawingBitmap = bmp
                        Dim img As New System.Windows.Controls.Image()
                        img.Source = wpfImg.WpfBitmapImage
                        img.Stretch = System.Windows.Media.Stretch.None
                        ' The button carries the ID as text, which the window hands back through
                        ' IconID.
                        img.ToolTip = iconID
                        Dim btn As New ResourceButton(img, CStr(iconID), Me.FileName)
                        Me.Icons.Add(btn)
                    End If

                End Sub

                Private Delegate Function EnumResNameProcDelegate(ByVal hModule As IntPtr, ByVal lpszType As IntPtr, ByVal lpszName As IntPtr, ByVal lParam As IntPtr) As Boolean

            End Class

        End Class

    End Class

End Namespace
