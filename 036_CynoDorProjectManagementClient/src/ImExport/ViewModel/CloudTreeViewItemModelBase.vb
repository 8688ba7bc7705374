' Lazy tree view models for browsing an FTP server: a server root, its directories and its files
' all derive from one base class that fetches its children on first read of Children. That fetch
' sends a LIST request for detail lines and an NLST request for bare names, then matches them to
' build sorted directory items followed by filtered file items. LoadChildren sets the base
' collection back to Nothing and raises a change so that the next read of Children lists the
' server again. IsNotAvailable spreads from an item to its already loaded children, and deleting a
' file reloads its parent.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Shared.Tools
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel


Namespace ImExport.ViewModel
''' <summary>
''' Viewmodel für eine Datei oder mehrere Dateien auf einem Ftp-Server
''' </summary>
Public MustInherit Class CloudTreeViewItemModelBase
    Inherits TreeViewItemViewModel

    ''' <summary>
    ''' Set to True when listing fails, and passed down to every child item that is already loaded.
    ''' </summary>
    Private _isNotAvailable As Boolean = False
    Private _CloudPath As CloudPathVI
    ''' <summary>
    ''' Created on first read of LoadingItem and reused after that.
    ''' </summary>
    Private _loadingItem As List(Of Windows.ViewModel.MessageTreeViewItemModel)
    Private _isExpanded As Boolean

    ''' <summary>
    ''' IsExpanded is assigned before ChildrenLoaded and FileFilter, so anything its setter starts
    ''' during construction still sees FileFilter unset.
    ''' </summary>
    Public Sub New(cloudpath As CloudPathVI, path As String, parent As TreeViewItemViewModel, isExpandedInitialy As Boolean, filter As String)
        MyBase.New(parent, True)

        Me._CloudPath = cloudpath
        Me._FullPath = path
        Me.IsExpanded = isExpandedInitialy
        Me.ChildrenLoaded = False
        Me.FileFilter = filter

    End Sub

    ''' <summary>
    ''' Filter der angibt, welche im Cloud gleichnamigene Dateien nur in Frage kommen
    ''' </summary>
    Protected Property FileFilter() As String

    ''' <summary>
    ''' LoadChildren sets this to False and the Finally block of LoadFilesAndDirectories sets it to
    ''' True; the IsExpanded setter reads it to decide whether existing children must be cleared
    ''' first.
    ''' </summary>
    Public Property ChildrenLoaded() As Boolean

    ''' <summary>
    ''' Property gibt an, ob der Ftp-Server ereichbar ist. Wenn Setter auf True gesetzt wird, hat das auch Auswirkung auf alle Kinder
    ''' </summary>
    Public Property IsNotAvailable() As Boolean
        Get
            Return _isNotAvailable
        End Get
        Private Set(value As Boolean)
            _isNotAvailable = value
            ' The check reads MyBase.Children, so an item whose children were never loaded is not
            ' made to list the server just to pass the flag on.
            If MyBase.Children.IsNotNull Then
                For Each child In Children
                    'Problem: 'Klassenvererbungshierarchie ist dirty
                    Dim item = TryCast(child, CloudTreeViewItemModelBase)
                    If item.IsNotNull Then
                        item.IsNotAvailable = value
                    End If
                Next
            End If

        End Set
    End Property

    Public Overridable ReadOnly Property Name() As String
        Get
            Return IO.Path.GetFileName(FullPath)
        End Get
    End Property

    ''' <summary>
    ''' Property gibt den Url als String
    ''' </summary>
    Public Overloads ReadOnly Property FullPath() As String

    Public Overridable ReadOnly Property Fullname() As String
        Get
            Return FullPath
        End Get
    End Property

    Public ReadOnly Property CloudPath() As CloudPathVI
        Get
            Return _CloudPath
        End Get
    End Property


    ''' <summary>
    ''' Read-through cache: the first read after construction or LoadChildren lists the server; an
    ''' exception is swallowed and leaves the collection Nothing.
    ''' </summary>
    Public Overloads Property Children() As ObservableCollection(Of TreeViewItemViewModel)
        Get

            Try
                If MyBase.Children.IsNull Then
                    MyBase.Children = LoadFilesAndDirectories()
                End If
            Catch
            End Try


            Return MyBase.Children
        End Get

        Set(value As ObservableCollection(Of TreeViewItemViewModel))
            MyBase.Children = value
            RaisePropertyChanged(Function() Children)
        End Set
    End Property

    ''' <summary>
    ''' A single "connecting" message item, parented to this item's parent, that can be shown while
    ''' the real children load.
    ''' </summary>
    Public ReadOnly Property LoadingItem() As List(Of Windows.ViewModel.MessageTreeViewItemModel)
        Get
            If _loadingItem.IsNull Then
                _loadingItem = New List(Of Windows.ViewModel.MessageTreeViewItemModel)
                _loadingItem.Add(New Windows.ViewModel.MessageTreeViewItemModel("  Verbindung wird hergestellt...", Parent))
            End If
            Return _loadingItem
        End Get
    End Property

    ''' <summary>
    ''' Expanding also expands every ancestor, and when the base reports a dummy child it clears
    ''' loaded children and resets them so they are listed again.
    ''' </summary>
    Public Overloads Property IsExpanded() As Boolean
        Get
            Return _isExpanded
        End Get
        Set(value As Boolean)
            If value <> _isExpanded Then
                _isExpanded = value
                RaisePropertyChanged("IsExpanded")
            End If

            ' Expand all the way up to the root.
            If _isExpanded AndAlso Parent IsNot Nothing Then
                Parent.IsExpanded = True
            End If

            If _isExpanded Then
                If (HasDummyChild) Then
                    ' Children are cleared only if a load has already finished; otherwise there is
                    ' nothing to clear.
                    If Not ChildrenLoaded Then
                    Else
                        Children.Clear()
                    End If

                    LoadChildren()
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Does not contact the server itself; raising the change makes the view read Children again,
    ''' and that read triggers LoadFilesAndDirectories.
    ''' </summary>
    Protected Overrides Sub LoadChildren()
        ChildrenLoaded = False
        MyBase.Children = Nothing
        RaisePropertyChanged(Function() Children)
    End Sub

    ''' <summary>
    ''' LIST lines give the entry type and NLST gives the names. Each LIST line is matched to the
    ''' longest NLST name it ends with, so names that contain spaces are still found. Any failure
    ''' replaces the result with a single error item.
    ''' </summary>
    Protected Overridable Function LoadFilesAndDirectories() As ObservableCollection(Of TreeViewItemViewModel)
        Dim childrenfiles As New SortedList(Of String, TreeViewItemViewModel)
        Dim childrendirs As New SortedList(Of String, TreeViewItemViewModel)
        Dim result As ObservableCollection(Of TreeViewItemViewModel)

        Try



            ' A fresh request is built for each command, because an FtpWebRequest can send only
            ' one request.
            Dim request As FtpWebRequest = GetWebRequest()
            request.Method = "LIST"


            'Details ausschnitt: 
            ' drwxr-x--- 19 <user-id> <user-group-id> 4096 Jun 17 09:24 ..
            'drwxr-xr-x  21 <user-id> <user-group-id>  509 Jul  9 12:29 .

            '          or 
            '          d, to indicate the directory
            'the character sets set by the user:

            '         r, to grant the read permission
            '         w, to grant the write permission
            '         x, to grant the execute permission
            '         s, to indicate the user ID bit

            'Get the File-list of the current directory
            Using response As WebResponse = request.GetResponse()

                Dim readerDetails As New StreamReader(response.GetResponseStream())

                ' The NLST request is sent while the LIST response is still open; both address the
                ' same Fullname.
                Dim requestnames As FtpWebRequest = GetWebRequest()
                requestnames.Method = "NLST"

                Using responseConst As WebResponse = requestnames.GetResponse()

                    Dim readerConst As New StreamReader(responseConst.GetResponseStream())
                    Dim liste As New List(Of String)

                    ' All names are read before the detail lines, because every detail line is
                    ' checked against the full list.
                    Dim fi As String = readerConst.ReadLine()
                    While fi.IsNotNull
                        liste.Add(fi)
                        fi = readerConst.ReadLine()
                    End While


                    'Loop through the file/directory information
                    Dim fileinDetail As String = readerDetails.ReadLine()


                    While fileinDetail.IsNotNull


                        ' Lines that start with "d" and end in "." are the "." and ".." entries
                        ' and are skipped.
                        If fileinDetail.StartsWithIC({"d"}) AndAlso Not fileinDetail.EndsWithIC(".") Then
                            'Directory
                            Dim name As String = liste.Where(Function(l) fileinDetail.EndsWithIC(System.IO.Path.GetFileName(l))).OrderByDescending(Function(l) System.IO.Path.GetFileName(l).Length).FirstOrDefault()
                            'the Name vom ls -L ist erst vom 9 Eintrag an korrekt (das weil andere Parameter (-d6 ..dann fahren die namen)
                            If name.IsNotNull Then
                                ' If NLST has both "data" and "my data" and the line ends in "my
                                ' data", both match and the longer "my data" is kept.
                                name = System.IO.Path.GetFileName(name)
                                childrendirs.Add(name, New CloudDirectoryTreeViewItemModel(Me.CloudPath, Path.Combine(Fullname, name).Replace("\", "/"), Me, Me.FileFilter))
                            End If
                        End If


                        ' Only lines that start with "d" or "-" produce items; any other line,
                        ' such as a link entry, is ignored.
                        If fileinDetail.StartsWithIC({"-"}) Then
                            'File
                            Dim andere = liste.Where(Function(l) fileinDetail.EndsWithIC(IO.Path.GetFileName(l))).OrderByDescending(Function(l) IO.Path.GetFileName(l).Length).Take(1)
                            ' A line can end with several NLST names. Only the longest one is
                            ' taken, and it is added if it passes the filter.
                            For Each file As String In andere 'sollte eigentlich nur einmal vorkommen


                                Dim name As String = System.IO.Path.GetFileName(file)

                                'Filter (z.B. *.gax) berücksichhtigen
                                Dim shouldAdd As Boolean = True
                                ' For filter "*.gax", "plan.gax" passes the ends-with test and
                                ' "plan.txt" fails it. For "*plan*" the name must contain "plan",
                                ' and for "plan*" it must start with it. A filter with no star at
                                ' either end keeps every file.
                                If Not Me.FileFilter.IsEmpty Then 'wenn filter angegeben
                                    If Me.FileFilter.StartsWithIC("*") Then 'filter beginnt mit *
                                        If Me.FileFilter.EndsWithIC("*") Then 'filter hat am anfang und am ende *
                                            shouldAdd = name.ContainsIC(Me.FileFilter.Replace("*", "")) 'alle dateien rausnehmen, die nicht den text enthalten
                                        Else
                                            shouldAdd = name.EndsWithIC(Me.FileFilter.Replace("*", "")) 'alle dateien rausnehmen, die nicht den Namen enthalten
                                        End If

                                    ElseIf Me.FileFilter.EndsWithIC("*") Then
                                        shouldAdd = name.StartsWithIC(Me.FileFilter.Replace("*", ""))
                                    End If

                                End If

                                ' Take(1) already limits the loop to one name, so Exit For only
                                ' ends that single pass.
                                If shouldAdd Then
                                    Dim model As New CloudFileTreeViewItemModel(Me.CloudPath, Path.Combine(Fullname, name).Replace("\", "/"), Me)
                                    childrenfiles.Add(name, model)
                                    Exit For
                                End If
                            Next
                        End If

                        'read the next file/directory info from the reader
                        fileinDetail = readerDetails.ReadLine()

                    End While

                    readerConst.Close()
                    readerDetails.Close()
                    response.Close()
                    responseConst.Close()

                End Using
            End Using

            ' This change notice is skipped while the base still reports a dummy child.
            RefreshChildren()

        Catch ex As Exception
            ' The error item is stored under the key "" so it appears among the files, and the
            ' item is marked unavailable.
            Fehler.Protocol.Write(ex)
            childrenfiles.Add("", New Windows.ViewModel.ErrorMessageTreeViewItemModel(ex, Me))
            Me.IsNotAvailable = True
        Finally
            ' Set on success and on failure, so a later expand clears whatever this call produced.
            Me.ChildrenLoaded = True
        End Try

        ' Directories come first and then files, each group in the key order of its SortedList.
        result = New ObservableCollection(Of TreeViewItemViewModel)(childrendirs.Values)
        result.AddRangeUnique(childrenfiles.Values)

        Return New ObservableCollection(Of TreeViewItemViewModel)(result)


    End Function

    ''' <summary>
    ''' Raises the Children change unless the base still reports a dummy child.
    ''' </summary>
    Protected Sub RefreshChildren()
        If Me.HasDummyChild Then : Return : End If 'Dummy: Nur Workround zum drüber gehen

        RaisePropertyChanged(Function() Children)
    End Sub

    ''' <summary>
    ''' Uses this item's Fullname with the login, SSL and passive settings of its CloudPath.
    ''' </summary>
    Public Function GetWebRequest() As FtpWebRequest
        Return Ftp.GetFtpWebRequest(Me.Fullname, CloudPath.Username, CloudPath.PasswordDecrypt, Me.CloudPath.UseSSL, Me.CloudPath.UsePassive)
    End Function

    Public Sub Reload()
        LoadChildren()
    End Sub

    ''' <summary>
    ''' Does nothing when the parent is missing or not a cloud item.
    ''' </summary>
    Public Sub ReloadParent()
        Dim parentitem = TryCast(Parent, CloudTreeViewItemModelBase)
        If parentitem.IsNotNull Then
            parentitem.Reload()
        End If

    End Sub

End Class

''' <summary>
''' Viewmodel für einen Ordner auf dem Ftp-Server
''' </summary>
Public Class CloudDirectoryTreeViewItemModel
    Inherits CloudTreeViewItemModelBase

    ''' <summary>
    ''' Directories start collapsed and pass the same file filter down to their own children.
    ''' </summary>
    Public Sub New(cloudpath As CloudPathVI, fullname As String, parent As TreeViewItemViewModel, fileFilter As String)
        MyBase.New(cloudpath, fullname, parent, False, fileFilter)
    End Sub



End Class

''' <summary>
''' ViewModel-Klasse für eine Datei auf einen Ftp-Server
''' </summary>
Public Class CloudFileTreeViewItemModel
    Inherits CloudTreeViewItemModelBase


    Public Sub New(cloudpath As CloudPathVI, fullname As String, parent As TreeViewItemViewModel)

        ' Files start expanded and get an empty filter.
        MyBase.New(cloudpath, fullname, parent, True, "")
    End Sub

    ''' <summary>
    ''' Reading Children here first runs the lazy load in the getter if the base collection is still
    ''' Nothing.
    ''' </summary>
    Protected Overrides Sub LoadChildren()
        Me.Children.Clear()
    End Sub

    Private _deleteFileCommand As ICommand
    Public ReadOnly Property DeleteFileCommand() As ICommand
        Get

            If _deleteFileCommand.IsNull() Then
                ' Created once on first read; it can always execute.
                _deleteFileCommand = New ViewModelCommand(Of CloudFileTreeViewItemModel)(Me, Function(c) True, AddressOf ExecuteDeleteFileCommand)
            End If

            Return _deleteFileCommand
        End Get
    End Property

    ''' <summary>
    ''' Sends DELE for this file's Fullname, then reloads the parent so the listing no longer shows
    ''' it. Errors are only reported to the user, and the tree is left as it was.
    ''' </summary>
    Public Sub ExecuteDeleteFileCommand()
        Try

            Dim request As System.Net.FtpWebRequest = MyBase.GetWebRequest
            request.Method = Net.WebRequestMethods.Ftp.DeleteFile

            Using response As System.Net.WebResponse = request.GetResponse()
                response.Close()
            End Using

            Me.ReloadParent()

        Catch ex As System.Net.WebException
            Dim response = TryCast(ex.Response, System.Net.FtpWebResponse)
            Dim statusCode As System.Net.FtpStatusCode = If(response IsNot Nothing, response.StatusCode, System.Net.FtpStatusCode.Undefined)

            Select Case statusCode
                ' The server refused the action on the file, which the message reports as missing
                ' write access.
                Case System.Net.FtpStatusCode.ActionNotTakenFileUnavailable
                    Fehler.Message.Show(New Exception($"Die Datei {Name.Highlight()} konnte nicht gelöscht  werden.{Environment.NewLine}Sie haben keinen Schreibzugriff auf dem FTP-Server!", ex))
                Case Else
                    Fehler.Message.Show(New Exception($"Die Datei {Name.Highlight()} konnte nicht gelöscht werden.{Environment.NewLine}{ex.Message}", ex))
            End Select


        Catch ex As Exception
            Fehler.Message.Show(New Exception("Beim Löschen ist ein Fehler aufgetreten.", ex))
        End Try
    End Sub

End Class

''' <summary>
''' Ftp-Server
''' </summary>
Public Class CloudServerTreeViewItemModel
    Inherits CloudTreeViewItemModelBase

    Sub New(cloudpath As CloudPathVI, fileFilter As String)
        ' The root has no path or parent; its name and Fullname both come from the URL of the
        ' connection.
        MyBase.New(cloudpath, String.Empty, Nothing, False, fileFilter)
        _name = cloudpath.Url

    End Sub


    Private _name As String

    Public Overrides ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Children build their paths on this URL, because the FullPath of the root is empty.
    ''' </summary>
    Public Overrides ReadOnly Property Fullname As String
        Get
            Return CloudPath.Url
        End Get
    End Property
End Class
End Namespace
