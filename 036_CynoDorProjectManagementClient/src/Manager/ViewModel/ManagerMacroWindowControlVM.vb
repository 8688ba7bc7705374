' Supplies the window-set flavour of the macro manager. A view model reads a text file named by
' Argument and stores its content as a new macro or over the selected one. A value converter turns
' the stored XML into an editable list of named window entries and back. A further view model
' lists which users and user groups are linked to one macro, and lets links be added or deleted.
' That list is reloaded on a BackgroundWorker whenever the macro changes or a link is added or
' removed, and only the newest reload's result is shown.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Linq
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Xml.Linq
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports System.IO


Namespace Manager.ViewModel

    ''' <summary>
    ''' Window-set variant of the macro content view model. The overrides fix its file filter, macro
    ''' type, help topic and details control, and enable the add and overwrite context menu items
    ''' only when a readable source file is given.
    ''' </summary>
    Public Class ManagerMacroWindowControlVM
        Inherits ManagerMacroContentControlVM

        ''' <summary>
        ''' Two filter entries: within each, '#' separates the description from the pattern, and '|'
        ''' separates the entries.
        ''' </summary>
        Protected Overrides Property FileFilter As String = "Fenster-Set-Dateien (*.txt)#*.txt|Alle Dateien (*.*)#*.*"
        Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.MacroType_Window

        ''' <summary>
        '''  Legt fest, ob der Kontextmenü-Eintrag "Ausgewähltes Macro zur Gruppe hinzufügen" aktiviert ist oder nicht.
        ''' </summary>
        Protected Overrides Property DefaultAddMacroWithGroup As Boolean = False

        Public Overrides Property TopicID As Integer = 20007
        ''' <summary>
        ''' The property initializer creates one details control per view model instance.
        ''' </summary>
        Public Overrides Property DetailsControl As ContentControl = New MacroWindowContentControl
#Region "ContextMenu"
        ''' <summary>
        '''  Liefert zurück ob der Punkt aufgenommen neue Makro anlegen gültig ist
        ''' </summary>
        Public Overrides Property CanAdd As Boolean
            Get
                ' True only in the user context and only when Argument names an existing file. The
                ' setter discards any value, so the result is always recomputed from that state.
                Return ContextType = ContextType.User AndAlso Argument.IsNotEmpty AndAlso File.Exists(Argument)
            End Get
            Set(value As Boolean)

            End Set
        End Property
        ''' <summary>
        '''  Liefert zurück ob der Punkt ausgewähltes Makro überschreiben gültig ist
        ''' </summary>
        Public Overrides Property CanOverwrite As Boolean
            Get
                ' Uses the same file test as CanAdd, plus a selected macro that is not read-only.
                ' For example, a read-only selection keeps this False even when the file is valid.
                Return ContextType = ContextType.User AndAlso Argument.IsNotEmpty AndAlso File.Exists(Argument) AndAlso
                       SelectedMacro.IsNotNull AndAlso Not SelectedMacro.IsReadonly
            End Get
            Set(value As Boolean)

            End Set
        End Property


        Protected Overrides Sub AddItem()
            ' Re-checks CanAdd so a direct call cannot bypass the menu's enablement. An empty
            ' read, including the "" that GetContent returns on failure, adds nothing.
            If Not CanAdd Then
                Return
            End If
            Dim Text = GetContent
            If Text.IsNotEmpty Then
                AddMacro(GetName, Text)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the selected macro's text only if three things hold: the guard passes, the user
        ''' answers Yes in the warning dialog, and the read yields non-empty text. Any other answer
        ''' leaves the macro untouched.
        ''' </summary>
        Protected Overrides Sub OverwriteItem()

            If Not Me.CanOverwrite Then
                Return
            End If
            If Not Helper.MessageBoxYesNo($"Wollen Sie {SelectedMacro.Name.Highlight} wirklich überschreiben?", "Warnung", SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.Yes Then
                Return
            End If

            Dim Text = GetContent
            If Text.IsNotEmpty Then SelectedMacro.Text = Text
        End Sub

        Protected Overrides Function GetContent() As String
            ' The file may have gone since the guard ran, so existence is tested again. On failure
            ' the user is told, and "" is returned, which both callers treat as nothing to store.
            If Argument.IsEmpty OrElse Not IO.File.Exists(Argument) Then
                Helper.MessageBoxOk("Die Darstellung kann nicht erstellt werden!", SharedUI.Windows.TaskDialog.TaskDialogIcon.Information)
                Return ""
            End If

            ' Read as code page 1252 rather than the default UTF-8 detection, so single-byte
            ' characters such as umlauts in the file keep their values.
            Dim fileContent As String = IO.File.ReadAllText(Argument, Encoding.GetEncoding(1252))
            Return fileContent

        End Function


#End Region

#Region "Daten"
#Region "Fenstereinstellungen"

        ''' <summary>
        ''' One row of the window-set editor: the Name and the raw Window text of a Table element.
        ''' Both setters raise change notification so bound controls update on edit.
        ''' </summary>
        Public Class MacroWindowItem
            Inherits SharedUI.ViewModel.ViewModelBase
            Private _name As String
            Public Property Name As String
                Get
                    Return _name
                End Get
                Set(value As String)
                    _name = value
                    RaisePropertyChanged("Name")
                End Set
            End Property

            Private _window As String
            Public Property Window As String
                Get
                    Return _window
                End Get
                Set(value As String)
                    _window = value
                    RaisePropertyChanged("Window")
                End Set
            End Property

        End Class


#End Region


#End Region

    End Class

    ''' <summary>
    ''' Converts between the macro's stored XML text and an editable collection of MacroWindowItem
    ''' rows. Convert reads the Table layout that ConvertBack writes.
    ''' </summary>
    Public Class WindowXmlToMacroWindowItemListConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim CurrentSelectionTotal As ObservableCollection(Of ManagerMacroWindowControlVM.MacroWindowItem) = Nothing
            ' Null, an empty string, or XML that fails to parse all yield Nothing, because the
            ' exception is swallowed and the collection stays unassigned.
            If Not value Is Nothing Then
                If CStr(value).IsNotEmpty Then
                    Try
                        Dim doc As XDocument = XDocument.Parse(value.ToString)
                        ' Takes every Table element at any depth, with no namespace, in document
                        ' order. The root name and the Sort attribute are not checked, so rows
                        ' come back in file order.
                        Dim DetailDefinition = doc.Descendants(XName.Get("Table", ""))
                        ' A missing Name attribute gives Nothing. Trim strips the line breaks
                        ' ConvertBack writes around the CDATA block, so stored newline + CDATA "x"
                        ' + newline becomes "x". It also strips any leading or trailing whitespace
                        ' of the original Window text.
                        CurrentSelectionTotal =
                            New ObservableCollection(Of Manager.ViewModel.ManagerMacroWindowControlVM.
                                             MacroWindowItem)(DetailDefinition.Select(Function(e) New Manager.ViewModel.ManagerMacroWindowControlVM.
                            MacroWindowItem With {.Name = e.@Name,
                                                  .Window = e.Value.Trim}).ToList)

                    Catch ex As Exception

                    End Try
                End If


            End If
            Return CurrentSelectionTotal
        End Function

        ''' <summary>
        ''' Anything other than an ObservableCollection of MacroWindowItem, including Nothing, gives
        ''' Nothing back.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Dim res As String = Nothing
            If value IsNot Nothing Then
                If TypeOf value Is ObservableCollection(Of Manager.ViewModel.ManagerMacroWindowControlVM.
                                                   MacroWindowItem) Then
                    Dim Liste = DirectCast(value, ObservableCollection(Of Manager.ViewModel.ManagerMacroWindowControlVM.MacroWindowItem))
                    Dim macroText As New StringBuilder
                    macroText.Append("<MapWindow>")
                    ' Sort numbers follow collection order starting at 1, so three rows get 1, 2
                    ' and 3 whatever their earlier order was.
                    Dim sort As Integer = 1
                    For Each item In Liste
                        ' Example for the first item named "A": <Table Name="A" Sort="1">, then
                        ' the CDATA block on its own line, then </Table>. Name is XML-escaped,
                        ' Window is inserted as it is.
                        macroText.AppendFormat("{3}<Table Name=""{0}"" Sort=""{1}"">{3}<![CDATA[{2}]]>{3}</Table>", System.Security.SecurityElement.Escape(item.Name), sort, item.Window, Environment.NewLine)
                        sort += 1
                    Next
                    ' The closing tag goes on its own line. An empty collection yields
                    ' "<MapWindow>", a newline, then "</MapWindow>".
                    macroText.AppendFormat("{0}</MapWindow>", Environment.NewLine)
                    res = macroText.ToString
                End If
            End If
            Return res
        End Function
    End Class

#Region "Rechteverwaltung"
    ''' <summary>
    ''' Ansicht für die Rechteverwaltung für das eine Makro
    ''' </summary>
    Partial Public Class AccessRightsLinkedUserVM
        Inherits SharedUI.ViewModel.ViewModelBase

#Region "Constructor"

        Public Sub New()

        End Sub

#End Region

#Region "Binding"
        ''' <summary>
        ''' Gibt das Makro zurück bzw. legt es fest
        ''' </summary>
        ''' <value>MacroVM-Objekt</value>
        ''' <returns>MacroVM-Objekt</returns>
        Public Property MacroVM As MacroVM
            Get
                Return _macroVM
            End Get
            Set(value As MacroVM)
                _macroVM = value
                ' Assigning a macro starts a background reload. Assigning Nothing clears the list
                ' at once, but only when it isn't already Nothing, which avoids a needless change
                ' notification.
                If _macroVM Is Nothing Then
                    If AuthorizationData IsNot Nothing Then
                        AuthorizationData = Nothing
                    End If

                Else
                    RefreshAuthorizationData()
                End If
            End Set
        End Property
        Private _macroVM As MacroVM

        ''' <summary>
        ''' Gibt zurück ob der Command ausgeführt werden kann
        ''' </summary>
        Private Function VisibleAuthorizationCommand() As Boolean

            ' Serves as CanExecute for RemoveAuthorizationCommand, so removal is offered only
            ' while a tree item is selected.
            If SelectedAuthorizationTreeViewItem Is Nothing Then
                Return False
            End If
            Return True
        End Function


        ''' <summary>
        ''' Gibt die Daten für Autorisierungen fürs Makro zurück bzw. legt es fest
        ''' </summary>
        ''' <value>Liste von TreeViewItemsViewModels</value>
        ''' <returns>Liste von TreeViewItemsViewModels</returns>
        Public Property AuthorizationData As List(Of SharedUI.ViewModel.TreeViewItemViewModel)
            Get
                Return _authorizationData
            End Get
            Set(value As List(Of SharedUI.ViewModel.TreeViewItemViewModel))
                _authorizationData = value
                RaisePropertyChanged(Function() Me.AuthorizationData)
            End Set
        End Property
        Private _authorizationData As List(Of SharedUI.ViewModel.TreeViewItemViewModel)

        ''' <summary>
        ''' Gibt das ausgewählte Element zurück bzw. legt es fest
        ''' </summary>
        ''' <value>TreeViewItemViewModel-Objekt</value>
        ''' <returns>TreeViewItemViewModel-Objekt</returns>
        Public Property SelectedAuthorizationTreeViewItem As SharedUI.ViewModel.TreeViewItemViewModel
            Get
                Return _selectedAuthorizationTreeViewItem
            End Get
            Set(value As SharedUI.ViewModel.TreeViewItemViewModel)
                _selectedAuthorizationTreeViewItem = value
                RaisePropertyChanged(Function() Me.SelectedAuthorizationTreeViewItem)
            End Set
        End Property
        Private _selectedAuthorizationTreeViewItem As SharedUI.ViewModel.TreeViewItemViewModel

        ''' <summary>
        ''' Führt den neuen Eintrag Befehl aus, oder gibt den aktuellen zurück
        ''' </summary>
        ''' <returns>ICommand-Objekt</returns>
        Public ReadOnly Property AddAuthorizationCommand As System.Windows.Input.ICommand
            Get
                ' Created on first access and cached, so bindings always get the same command
                ' instance. Adding is always enabled.
                If ObjectExtensions.IsNull(_addAuthorizationCommand) Then
                    _addAuthorizationCommand = New SharedUI.Commands.ViewModelCommand(Of AccessRightsLinkedUserVM)(Me, Function() True, Sub() ExecuteAddAuthorizationCommand())
                End If
                Return _addAuthorizationCommand
            End Get
        End Property
        Private _addAuthorizationCommand As System.Windows.Input.ICommand

        ''' <summary>
        ''' Entfernt das Auswahl Befehl aus, oder gibt den aktuellen zurück
        ''' </summary>
        ''' <returns>ICommand-Objekt</returns>
        Public ReadOnly Property RemoveAuthorizationCommand As System.Windows.Input.ICommand
            Get
                If ObjectExtensions.IsNull(_removeAuthorizationCommand) Then
                    ' CanExecute delegates to VisibleAuthorizationCommand, so the command follows
                    ' the current tree selection.
                    _removeAuthorizationCommand = New SharedUI.Commands.ViewModelCommand(Of AccessRightsLinkedUserVM)(Me, Function() Me.VisibleAuthorizationCommand(), Sub() ExecuteRemoveAuthorizationCommand())
                End If
                Return _removeAuthorizationCommand
            End Get
        End Property
        Private _removeAuthorizationCommand As System.Windows.Input.ICommand

#End Region

#Region "Methods"
        ''' <summary>
        ''' Aktualisiert die Daten der Autorisierung
        ''' </summary>
        Private Sub RefreshAuthorizationData()
            ' DoWork runs on a pool thread. RunWorkerCompleted is raised on the calling thread's
            ' synchronization context, so AuthorizationData is assigned on the UI thread. Each
            ' call starts its own worker, and only the most recently started one sets the data.
            Dim bw = New System.ComponentModel.BackgroundWorker()
            _refreshWorker = bw
            AddHandler bw.DoWork, AddressOf WorkerRefreshAuthorizationData
            AddHandler bw.RunWorkerCompleted, AddressOf WorkerRefreshAuthorizationDataFertig

            bw.RunWorkerAsync()
        End Sub
        Private _refreshWorker As System.ComponentModel.BackgroundWorker

        ''' <summary>
        ''' Aktualisiert die Daten der Autorisierung
        ''' </summary>
        Private Sub WorkerRefreshAuthorizationData(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            ' The data layer is opened and disposed inside the worker. All entity loading,
            ' including the reference loads behind the sort keys, therefore happens on the pool
            ' thread while the layer is open.
            Using Accesslayer = New MacroBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
                ' If MacroVM or its Macro is missing, or the macro ID is no longer found, the
                ' worker returns without setting e.Result. The completion handler then assigns
                ' Nothing and the tree empties.
                If ObjectExtensions.IsNull(MacroVM) OrElse ObjectExtensions.IsNull(MacroVM.Macro) Then Return
                Dim WorkerMacro = Accesslayer.GetMacro(MacroVM.Macro.MacroID)
                If ObjectExtensions.IsNull(WorkerMacro) Then Return
                WorkerMacro.MacroUser.LazyLoad : WorkerMacro.MacroUserGroup.LazyLoad
                ' Groups are added first, ordered by group name, then users ordered by user name,
                ' so the tree shows all groups before any user.
                Dim data As New List(Of SharedUI.ViewModel.TreeViewItemViewModel)

                '**************************************************BENUTZER-GRUPPE*******************
                'Benützergruppen 
                Dim usergroup = WorkerMacro.MacroUserGroup.OrderBy(Function(gl) MacroUserName(gl)).ToList
                For Each gl In usergroup
                    Dim mug As MacroUserGroup = gl
                    Dim ug As UserGroup = gl.UserGroup
                    ' Group items also receive the reloaded macro, while user items get only the
                    ' user and its link row.
                    data.Add(New Client.ViewModel.MacroUserGroupRightsTreeViewItem With {.UserGroup = ug, .MacroUserGroup = mug, .Macro = WorkerMacro})
                Next

                '**************************************************BENUTZER-VERWALTUNG*****************
                Dim user = WorkerMacro.MacroUser.OrderBy(Function(gl) UserName(gl)).ToList
                For Each gl In user
                    Dim mug As MacroUser = gl
                    Dim ug As User = gl.User
                    data.Add(New Client.ViewModel.MacroUserRightsTreeViewItem With {.User = ug, .MacroUser = mug})
                Next
                ' The list leaves the worker only through e.Result. The bound property is set
                ' later by the completion handler.
                e.Result = data
            End Using
        End Sub

        ''' <summary>
        ''' Sort key for group links: the group reference is loaded before its name is read, so
        ''' ordering works on link rows freshly fetched in the worker.
        ''' </summary>
        Private Function MacroUserName(ByVal t As MacroUserGroup) As String
            t.UserGroupReference.LazyLoad
            Return t.UserGroup.Name
        End Function

        ''' <summary>
        ''' Sort key for user links, loaded the same way as MacroUserName.
        ''' </summary>
        Private Function UserName(ByVal t As MacroUser) As String
            t.UserReference.LazyLoad
            Return t.User.Name
        End Function

        ''' <summary>
        ''' Aktualisiert die Daten für Autorisierungen fürs Makro fertig. 
        ''' </summary>
        Private Sub WorkerRefreshAuthorizationDataFertig(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
            ' Stale reloads are ignored: if another refresh started after this worker, only that
            ' later worker's result is applied.
            If sender IsNot _refreshWorker Then Return
            Try
                ' If DoWork threw, reading e.Result rethrows that error, as BackgroundWorker does.
                ' The error is then shown below and the list keeps its previous value.
                AuthorizationData = CType(e.Result, List(Of SharedUI.ViewModel.TreeViewItemViewModel))

                If MacroVM IsNot Nothing Then
                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Takes the selected user or user group off the macro and reloads the authorization list.
        ''' </summary>
        Private Sub ExecuteRemoveAuthorizationCommand()
            Try
                Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
                    ' The selected item is either a user link or a group link. The matching row is
                    ' fetched again by ID in a fresh store and deleted there. If that row no
                    ' longer exists, First throws and the error is shown.
                    Dim userItem = TryCast(SelectedAuthorizationTreeViewItem, MacroUserRightsTreeViewItem)
                    Dim userGroupItem = TryCast(SelectedAuthorizationTreeViewItem, MacroUserGroupRightsTreeViewItem)
                    If userItem IsNot Nothing Then
                        Dim id = userItem.MacroUser.MacroUserID
                        store.DeleteObject(store.MacroUser.First(Function(mu) mu.MacroUserID = id))
                    ElseIf userGroupItem IsNot Nothing Then
                        Dim id = userGroupItem.MacroUserGroup.MacroUserGroupID
                        store.DeleteObject(store.MacroUserGroup.First(Function(mug) mug.MacroUserGroupID = id))
                    Else
                        ' If the selection is neither kind of link, nothing is saved and no reload
                        ' starts.
                        Return
                    End If
                    store.SaveChanges()
                End Using
                ' The reload starts after the store is disposed, and only when the delete was
                ' saved.
                RefreshAuthorizationData()
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Opens the assignment dialog for the current macro modally, then reloads the list after
        ''' it closes, whatever the dialog result. With no MacroVM set, reading MacroVM.Macro throws
        ''' and the error is shown.
        ''' </summary>
        Private Sub ExecuteAddAuthorizationCommand()
            Try
                Dim verwaltung As New Windows.AssignmentWindow(New AssignUserOrUserGroupToMacroVM(MacroVM.Macro))
                If ObjectExtensions.IsNull(verwaltung) Then
                    Return
                End If
                ' When Owner is set, the dialog is owned by the window that contains it, so the
                ' dialog stays above that window.
                If ExtensionFunctions.IsNotNull(Me.Owner) Then
                    verwaltung.Owner = Window.GetWindow(Me.Owner)
                End If

                verwaltung.ShowDialog()
                Me.RefreshAuthorizationData()
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try


        End Sub

#End Region

    End Class


#End Region
End Namespace
