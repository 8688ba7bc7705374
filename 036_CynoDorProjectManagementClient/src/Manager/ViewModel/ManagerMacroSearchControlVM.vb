' Presents a search-type macro in the macro manager and keeps its table relation and serialized
' search settings in step with the data store. Selecting a macro reloads its table relation,
' deserializes the macro text into SearchData and updates the link and column-button captions.
' Picking a relation in the link manager validates it, renames the macro, moves its group links
' and resets the search settings to defaults. Changes made to the current SearchData are saved
' back into the macro text straight away through its PropertyChanged event. The Refreshing flag
' stops those saves while the view model is being reloaded.
Imports CynoDor.Contracts.Interfaces
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.SharedUI.Commands
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared.Types.Search
Imports CynoDor.SharedUI
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared.Types

Namespace Manager.ViewModel

    Public Class ManagerMacroSearchControlVM
        Inherits ManagerMacroBaseControlVM

        ''' <summary>
        ''' First caption line of both column-manager buttons; the second line is the table name or
        ''' a placeholder.
        ''' </summary>
        Private Const Spaltenmanagerstring As String = "Spaltenmanager"

        Sub New()
            MacroType = MacroTypeEnum.Search           'New: Festlegen des MacroType
            TopicID = 20006
            DetailsControl = New MacroSearchContentControl()
            OverwriteCommandVisible = Visibility.Collapsed
            ColumnGroupFolderVisible = Visibility.Visible
            ColumnGroupVisible = Visibility.Visible
            ColumnMenuVisible = Visibility.Visible
            ColumnButtonPadVisible = Visibility.Visible
            ColumnButtonPadIconVisible = Visibility.Visible
            ColumnSortVisible = Visibility.Visible
        End Sub

#Region "overridden Properties"

        Protected Overrides Property MacroType() As MacroTypeEnum
        Public Overrides Property TopicID As Integer
        Public Overrides Property DetailsControl As ContentControl
        Public Overrides Property OverwriteCommandVisible As Visibility

#End Region

#Region "Properties"
        ''' <summary>
        ''' Setting the relation rebuilds the captions and notifies EditContentDetailsEnabled and
        ''' SearchSettings, so bindings that depend on a relation being present update together.
        ''' </summary>
        Private Property MacroTableRelation As TableRelation
            Get
                Return _macroTableRelation
            End Get
            Set
                _macroTableRelation = Value
                SetLinkAndButtonText()
                RaisePropertyChanged()
                RaisePropertyChanged("EditContentDetailsEnabled")
                RaisePropertyChanged("SearchSettings")
            End Set
        End Property

        ''' <summary>
        ''' While True, SaveSearchSettings does nothing, so SearchData swapped in during a reload or
        ''' reset is not written back to the macro.
        ''' </summary>
        Private Property Refreshing As Boolean

        Dim _macroTableRelation As TableRelation

        ''' <summary>
        ''' In user context, source columns may be edited only when the user has ReadWrite on the
        ''' source table's group; every other context allows editing. MacroTableRelation must be
        ''' set, which CanOpenSourceColumnsDialog ensures before this is read.
        ''' </summary>
        Private ReadOnly Property SourceTableModify As Boolean
            Get
                Select Case ContextType
                    Case ContextType.User
                        Return User.IsNotNull AndAlso MacroTableRelation.SourceTable.Group.GetGroupUserState(User) = GroupUserState.ReadWrite
                    Case Else
                        Return True
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Same rule as SourceTableModify, applied to the group of the destination table.
        ''' </summary>
        Private ReadOnly Property TargetTableModify As Boolean
            Get
                Select Case ContextType
                    Case ContextType.User
                        Return User.IsNotNull AndAlso MacroTableRelation.DestinationTable.Group.GetGroupUserState(User) = GroupUserState.ReadWrite
                    Case Else
                        Return True
                End Select
            End Get
        End Property


        ''' <summary>
        ''' An empty or Nothing value falls back to the placeholder on the next read, so assigning
        ''' "" shows "Verknüpfung festlegen" again.
        ''' </summary>
        Public Property LinkText As String
            Get
                If String.IsNullOrEmpty(_linkText) Then
                    _linkText = "Verknüpfung festlegen"
                End If

                Return _linkText
            End Get
            Set
                _linkText = Value
                RaisePropertyChanged()
            End Set
        End Property

        Private _linkText As String

        ''' <summary>
        ''' Defaults to the "Basistabelle" placeholder when empty, matching what
        ''' SetLinkAndButtonText writes when no relation is set.
        ''' </summary>
        Public Property ButtonSourcetableText As String
            Get
                If String.IsNullOrEmpty(_buttonSourcetableText) Then
                    _buttonSourcetableText = Spaltenmanagerstring & Environment.NewLine & "Basistabelle"
                End If

                Return _buttonSourcetableText
            End Get
            Set
                _buttonSourcetableText = Value
                RaisePropertyChanged()
            End Set
        End Property

        Public Property ButtonTargettableText As String
            Get
                If String.IsNullOrEmpty(_buttonTargettableText) Then
                    _buttonTargettableText = Spaltenmanagerstring & Environment.NewLine & "Verknüpfungstabelle"
                End If

                Return _buttonTargettableText
            End Get
            Set
                _buttonTargettableText = Value
                RaisePropertyChanged()
            End Set
        End Property

        Private _buttonSourcetableText As String
        Private _buttonTargettableText As String

        ''' <summary>
        ''' The handler is detached from the old instance before the swap, so edits to a replaced
        ''' SearchData no longer reach the macro. Replacing the instance does not save by itself;
        ''' callers call SaveSearchSettings afterwards.
        ''' </summary>
        Public Property SearchSettings As SearchData
            Get
                Return _searchsettings
            End Get
            Set
                If _searchsettings.IsNotNull Then RemoveHandler _searchsettings.PropertyChanged, AddressOf SearchDataChanged
                _searchsettings = value
                If _searchsettings.IsNotNull Then AddHandler _searchsettings.PropertyChanged, AddressOf SearchDataChanged
                RaisePropertyChanged()
            End Set
        End Property

        Private _searchsettings As SearchData

        ''' <summary>
        ''' Recomputed whenever MacroTableRelation is set, because its setter raises this name.
        ''' </summary>
        Public ReadOnly Property EditContentDetailsEnabled As Boolean
            Get
                Return MacroTableRelation.IsNotNull
            End Get
        End Property

#End Region

#Region "overridden ColumnProperties"
        Public Overrides Property ColumnGroupFolderVisible As Visibility
        Public Overrides Property ColumnGroupVisible As Visibility
        Public Overrides Property ColumnMenuVisible As Visibility
        Public Overrides Property ColumnButtonPadVisible As Visibility
        Public Overrides Property ColumnButtonPadIconVisible As Visibility
        Public Overrides Property ColumnSortVisible As Visibility
#End Region

#Region "Commands"

        ''' <summary>
        ''' Create and delete are always executable. Both check for a relation themselves and show a
        ''' message box when none is set.
        ''' </summary>
        Public ReadOnly Property CreateConfigCommand As ICommand = New ViewModelCommand(Of ManagerMacroSearchControlVM)(Me, Function(myself) True, Sub(myself) myself.CreateConfig())
        Public ReadOnly Property DeleteConfigCommand As ICommand = New ViewModelCommand(Of ManagerMacroSearchControlVM)(Me, Function(myself) True, Sub(myself) myself.DeleteConfig())
        Public ReadOnly Property OpenSourceColumnsCommand As ICommand = New ViewModelCommand(Of ManagerMacroSearchControlVM)(Me, AddressOf CanOpenSourceColumnsDialog, AddressOf OpenSourceColumnsDialog)
        Public ReadOnly Property OpenTargetColumnsCommand As ICommand = New ViewModelCommand(Of ManagerMacroSearchControlVM)(Me, AddressOf CanOpenTargetColumnsDialog, AddressOf OpenTargetColumnsDialog)
        ''' <summary>
        ''' Runs the link manager in change mode, with addNewMacro False, for the selected macro. It
        ''' is enabled only while a macro is selected.
        ''' </summary>
        Public ReadOnly Property OpenLinkManagerCommand As ICommand = New ViewModelCommand(Of ManagerMacroSearchControlVM)(Me, AddressOf CanOpenLinkManager, AddressOf OpenLinkManagerAddMacro)
#End Region

        ''' <summary>
        ''' Adding a search macro starts from choosing a table relation, so the link manager runs in
        ''' add mode.
        ''' </summary>
        Protected Overrides Sub AddItem()
            OpenLinkManager(True)
        End Sub

        ''' <summary>
        ''' Builds search settings for the selected macro from its ID and name through SearchBL,
        ''' then saves them as the macro text.
        ''' </summary>
        Private Sub CreateConfig()
            If MacroTableRelation Is Nothing Then
                MsgBox("Es wurde noch keine Verknüpfung ausgewählt. Bitte wählen Sie zuerst eine Verknüpfung aus.")
                Return
            End If

            Using projektManagementDataStore = New SearchBL(ApplicationInfo.GetInfo().ProjektManagementDataStore)
                SearchSettings = projektManagementDataStore.GetSearchDataFromMacro(SelectedMacro.Macro.MacroID, SelectedMacro.Macro.Name)
            End Using

            SaveSearchSettings()
        End Sub

        ''' <summary>
        ''' Clears the configuration by saving a fresh, empty SearchData as the macro text.
        ''' </summary>
        Private Sub DeleteConfig()
            If MacroTableRelation Is Nothing Then
                MsgBox("Es wurde noch keine Verknüpfung ausgewählt. Bitte wählen Sie zuerst eine Verknüpfung aus.")
                Return
            End If

            Dim oSearchData = New SearchData()
            SearchSettings = oSearchData
            SaveSearchSettings()
        End Sub

        Private Sub OpenLinkManagerAddMacro()
            OpenLinkManager(False)
        End Sub

        ''' <summary>
        ''' Opens the link manager with the caller's context, user and groups, preselecting the
        ''' current relation unless a new macro is being added. The chosen relation is applied only
        ''' when it passes ValidateTablerelation.
        ''' </summary>
        Private Sub OpenLinkManager(Optional ByVal addNewMacro As Boolean = False)
            Dim selectedTableRelation As TableRelationVM = Nothing

            Dim linkManagerWindow = New LinkManagerWindow()
            If Owner.IsNotNull Then linkManagerWindow.Owner = Window.GetWindow(Owner)
            linkManagerWindow.ViewModel.ContextType = ContextType

            If User.IsNotNull Then linkManagerWindow.ViewModel.User = User
            If Groups.IsNotNull Then linkManagerWindow.ViewModel.Groups = Groups

            linkManagerWindow.Refresh()

            ' The relation is preselected only after Refresh, so that the link manager already
            ' holds its list.
            If MacroTableRelation.IsNotNull AndAlso Not addNewMacro Then linkManagerWindow.ViewModel.SelectTableRelation(MacroTableRelation.TableRelationID)

            ' Only a dialog that returns True yields a selection. Cancel leaves
            ' selectedTableRelation Nothing, and nothing changes.
            If linkManagerWindow.ShowDialog() Then
                selectedTableRelation = linkManagerWindow.ViewModel.SelectedTableRelation
            End If

            ' Proceeds in add mode, when no relation is set, or when a different relation was
            ' chosen. Reselecting the current relation in change mode does nothing.
            If selectedTableRelation.IsNotNull AndAlso (addNewMacro OrElse Not MacroTableRelation.IsNotNull OrElse Not selectedTableRelation.TableRelation.IsEqual(MacroTableRelation)) AndAlso ValidateTablerelation(selectedTableRelation) Then
                ' The group for a new macro is the first of Groups when Groups has entries,
                ' otherwise the group of the selected source table.
                Dim group = If(Groups.IsNotEmpty(), Groups.First(), selectedTableRelation.TableRelation.SourceTable.Group)

                If addNewMacro Then
                    AddMacro("", "", group)
                End If

                ' This must run before MacroTableRelation is reassigned, because
                ' SaveMacroTableRelation compares the new relation with the old one to decide
                ' which group links to drop.
                SaveMacroTableRelation(selectedTableRelation.TableRelation)
                MacroTableRelation = selectedTableRelation.TableRelation
                ' Defaults are applied with saving suppressed, then saved once below.
                Refreshing = True
                SetStandardValues()
                Refreshing = False
                SaveSearchSettings()
            End If
        End Sub

        Private Function CanOpenLinkManager() As Boolean
            If SelectedMacro.IsNull Then
                Return False
            End If

            Return True
        End Function

        Private Function CanOpenSourceColumnsDialog() As Boolean
            If MacroTableRelation.IsNull Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Opens the column settings for the source table, which is read again from the store. The
        ''' dialog allows editing only as far as SourceTableModify permits.
        ''' </summary>
        Private Sub OpenSourceColumnsDialog()
            Dim columnW As New MultiEditorColumnSettings()
            If Owner.IsNotNull() Then columnW.Owner = Window.GetWindow(Owner)
            columnW.Title = String.Format("Spalteneinstellungen zu {0}", MacroTableRelation.SourceTable.DisplayName)
            columnW.ColumnSettings.SelectedTable = New TableTreeViewItem(ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetTable(MacroTableRelation.SourceTable.TableID), Nothing)
            columnW.ColumnSettings.HasModify = SourceTableModify

            columnW.ShowDialog()
        End Sub

        ''' <summary>
        ''' A relation whose source and destination are the same table has no separate target to
        ''' configure. This matches the "Nicht verfügbar" caption.
        ''' </summary>
        Private Function CanOpenTargetColumnsDialog() As Boolean
            If MacroTableRelation.IsNull Then
                Return False
            End If

            Return Not MacroTableRelation.SourceTable.Equals(MacroTableRelation.DestinationTable)
        End Function

        ''' <summary>
        ''' Same as OpenSourceColumnsDialog, for the destination table, with TargetTableModify
        ''' deciding whether editing is allowed.
        ''' </summary>
        Private Sub OpenTargetColumnsDialog()
            Dim columnW As New MultiEditorColumnSettings()
            If Owner.IsNotNull() Then columnW.Owner = Window.GetWindow(Owner)
            columnW.Title = String.Format("Spalteneinstellungen zu {0}", MacroTableRelation.DestinationTable.DisplayName)
            columnW.ColumnSettings.SelectedTable = New TableTreeViewItem(ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetTable(MacroTableRelation.DestinationTable.TableID), Nothing)
            columnW.ColumnSettings.HasModify = TargetTableModify

            columnW.ShowDialog()
        End Sub

        ''' <summary>
        ''' SearchSettings is always reset, even when the early return below skips the menu.
        ''' </summary>
        Private Sub SetStandardValues()
            SearchSettings = New SearchData()

            If SelectedMacro.IsNull OrElse MacroTableRelation.IsNull Then
                Return
            End If

            ' ALKIS groups get the fixed menu "ALKIS". Otherwise the menu becomes
            ' "<application>\Suchen", for example "Foo" gives "Foo\Suchen". An empty application
            ' name leaves the menu as it was.
            If MacroTableRelation.SourceTable.Group.IsAlkis(Nothing) Then
                SelectedMacro.Macro.Menu = "ALKIS"
            Else
                Dim applicationName = MacroTableRelation.SourceTable.Group.GetApplicationName(Nothing)
                If applicationName.IsNotEmpty() Then SelectedMacro.Macro.Menu = String.Format("{0}\Suchen", applicationName)
            End If
        End Sub

        ''' <summary>
        ''' Any change of selection reloads the relation and search settings for the newly selected
        ''' macro.
        ''' </summary>
        Protected Overrides Sub SelectedMacroChanged(macroVM As MacroVM)
            RefreshMultiEditor()
        End Sub

        ''' <summary>
        ''' Reload order: relation first, then the search settings from the macro text. Text that
        ''' does not deserialize falls back to defaults. Captions are refreshed last, after
        ''' Refreshing is cleared.
        ''' </summary>
        Private Sub RefreshMultiEditor()
            Refreshing = True

            RefreshMacroTableRelation()

            If SelectedMacro.IsNotNull AndAlso SelectedMacro.Macro.IsNotNull Then
                Dim tmpSearch = SearchData.Deserialize(SelectedMacro.Text)

                If tmpSearch.IsNull Then 'New old ManagerMacro
                    SetStandardValues()
                    SaveSearchSettings()
                Else
                    SearchSettings = tmpSearch
                End If
            Else
                SetStandardValues()
            End If

            Refreshing = False
            SetLinkAndButtonText()
        End Sub

        Private Sub RefreshMacroTableRelation()
            ' With no macro, or a macro without an ID, there is no stored relation to look up.
            If SelectedMacro.IsNull OrElse SelectedMacro.Macro.IsNull OrElse SelectedMacro.Macro.MacroID.IsNull() Then
                MacroTableRelation = Nothing
                Return
            End If

            Using projektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                Dim Macro = projektManagementDataStore.GetUserMacroWithTableRelations(SelectedMacro.Macro.MacroID)

                ' A macro the store does not return also clears the relation.
                MacroTableRelation = If(Macro.IsNotNull, Macro.TableRelation, Nothing)
            End Using
        End Sub

        ''' <summary>
        ''' Writes the serialized SearchSettings into the macro text and persists the macro. It is
        ''' skipped while Refreshing or when no macro is selected.
        ''' </summary>
        Private Sub SaveSearchSettings()
            If SelectedMacro.IsNotNull AndAlso SelectedMacro.Macro.IsNotNull AndAlso Not Refreshing Then
                Using projektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    Dim content = SearchSettings.Serialize()

                    SelectedMacro.Macro.Text = content
                    projektManagementDataStore.SaveMacroChanges(SelectedMacro.Macro, True)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Names the macro after the new relation, stores the relation ID on the macro and moves
        ''' the macro's group links from the old relation's groups to the new ones. newTableRelation
        ''' must not be Nothing, because its ID and groups are read without a check.
        ''' </summary>
        Private Sub SaveMacroTableRelation(newTableRelation As TableRelation)
            Using projektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                If newTableRelation.IsNotNull Then
                    ' List relations use the source table name alone. Other relations use "Source
                    ' -> Destination", for example "Parcels -> Owners".
                    If newTableRelation.RelationType = LinkType.List.ToString() Then
                        SelectedMacro.Name = newTableRelation.SourceTable.DisplayName
                    Else
                        SelectedMacro.Name = String.Format("{0} -> {1}", newTableRelation.SourceTable.DisplayName, newTableRelation.DestinationTable.DisplayName)
                    End If
                End If

                projektManagementDataStore.UpdateMacro(SelectedMacro.Macro, "Name")
                projektManagementDataStore.UpdateMacro(SelectedMacro.Macro.MacroID, newTableRelation.TableRelationID)

                ' Group links are dropped only when the relation really changed and only for
                ' groups that differ. For example, an old source group A and a new source group B
                ' removes the macro from A, while a shared destination group keeps its link.
                If MacroTableRelation.IsNotNull AndAlso Not newTableRelation.TableRelationID.Equals(MacroTableRelation.TableRelationID) Then
                    If Not MacroTableRelation.SourceTable.Group.GroupID = newTableRelation.SourceTable.Group.GroupID Then
                        projektManagementDataStore.DeleteGroupMacro(MacroTableRelation.SourceTable.Group.GroupID, SelectedMacro.Macro.MacroID)
                    End If

                    If Not MacroTableRelation.DestinationTable.Group.GroupID = newTableRelation.DestinationTable.Group.GroupID Then
                        projektManagementDataStore.DeleteGroupMacro(MacroTableRelation.DestinationTable.Group.GroupID, SelectedMacro.Macro.MacroID)
                    End If
                End If

                ' Links to the new source and destination groups are written after the removals
                ' above.
                projektManagementDataStore.UpdateMacroGroupMacro(SelectedMacro.Macro, newTableRelation.SourceTable.Group)
                projektManagementDataStore.UpdateMacroGroupMacro(SelectedMacro.Macro, newTableRelation.DestinationTable.Group)
                SelectedMacro.ReloadMacro()
            End Using

            ' Reads the stored relation back so MacroTableRelation reflects what was saved.
            RefreshMacroTableRelation()
        End Sub

        Private Sub SetLinkAndButtonText()
            If MacroTableRelation.IsNotNull Then
                ' A relation whose source and destination are the same table shows only that
                ' table's name, and the target button is marked unavailable.
                If MacroTableRelation.SourceTable.Equals(MacroTableRelation.DestinationTable) Then
                    LinkText = String.Format("{0}", MacroTableRelation.SourceTable.DisplayName)
                    ButtonSourcetableText = String.Format("{0}{1}{2}", Spaltenmanagerstring, Environment.NewLine, MacroTableRelation.SourceTable.DisplayName)
                    ButtonTargettableText = "Nicht verfügbar"
                Else
                    ' Two different tables produce a three-line link text: the source name,
                    ' "verknüpft mit", then the destination name.
                    LinkText = String.Format("{0}{1}verknüpft mit{2}{3}", MacroTableRelation.SourceTable.DisplayName, Environment.NewLine, Environment.NewLine, MacroTableRelation.DestinationTable.DisplayName)
                    ButtonSourcetableText = String.Format("{0}{1}{2}", Spaltenmanagerstring, Environment.NewLine, MacroTableRelation.SourceTable.DisplayName)
                    ButtonTargettableText = String.Format("{0}{1}{2}", Spaltenmanagerstring, Environment.NewLine, MacroTableRelation.DestinationTable.DisplayName)
                End If
            Else
                LinkText = "Verknüpfung festlegen"
                ButtonSourcetableText = String.Format("{0}{1}{2}", Spaltenmanagerstring, Environment.NewLine, "Basistabelle")
                ButtonTargettableText = String.Format("{0}{1}{2}", Spaltenmanagerstring, Environment.NewLine, "Verknüpfungstabelle")
            End If
        End Sub

        ''' <summary>
        ''' Accepts a relation only if it is valid, both tables are database tables, and both share
        ''' one DatabasePathID. Group and group-folder contexts add a membership check. Each failure
        ''' shows its own warning and returns False.
        ''' </summary>
        Private Function ValidateTablerelation(newrel As TableRelationVM) As Boolean
            ' An IsValid of Nothing counts as invalid.
            If Not newrel.IsValid.GetValueOrDefault() Then
                Helper.MessageBoxWarning(String.Format("Die Verknüpfung ist nicht valide.{0}Bitte wählen Sie eine andere Verknüpfung aus.", Environment.NewLine))
                Return False
            End If

            If Not (newrel.SourceTable.IsDbTable AndAlso newrel.DestinationTable.IsDbTable) Then   'ifs stellt Database-Table voraus !
                Helper.MessageBoxWarning(String.Format("Die Tabellen in dieser Verknüpfung müssen alle Datanbank-Tabellen sein.{0}Bitte wählen Sie eine andere Verknüpfung aus.", Environment.NewLine))
                Return False
            End If

            If newrel.SourceTable.Table.DatabasePath.DatabasePathID <> newrel.DestinationTable.Table.DatabasePath.DatabasePathID Then
                Helper.MessageBoxWarning(String.Format("Die Tabellen in dieser Verknüpfung müssen alle im gleichen Datenbankpfad liegen.{0}Bitte wählen Sie eine andere Verknüpfung aus.", Environment.NewLine))
                Return False
            End If

            ' In group context, exactly one group must be given and must own the source or the
            ' destination table. In group-folder context, any listed group may own either table.
            ' Other contexts pass.
            Select Case Me.ContextType
                Case ContextType.Group
                    If Groups.IsNotNull AndAlso Groups.Count = 1 Then
                        If Groups.First().GroupID.Equals(newrel.SourceTable.Table.Group.GroupID) OrElse Groups.First().GroupID.Equals(newrel.DestinationTable.Table.Group.GroupID) Then
                            Return True
                        End If
                    End If

                    Helper.MessageBoxWarning(String.Format("Die Verknüpfung ist in dieser Gruppe nicht enthalten.{0}Bitte wählen Sie eine andere Verknüpfung aus.", Environment.NewLine))
                    Return False
                Case ContextType.GroupFolder
                    If Groups.IsNotEmpty Then
                        If Groups.Any(Function(grp) grp.GroupID.Equals(newrel.SourceTable.Table.Group.GroupID) OrElse grp.GroupID.Equals(newrel.DestinationTable.Table.Group.GroupID)) Then
                            Return True
                        End If
                    End If

                    Helper.MessageBoxWarning(String.Format("Die Verknüpfung ist in keiner Gruppe dieses Ordners enthalten.{0}Bitte wählen Sie eine andere Verknüpfung aus.", Environment.NewLine))
                    Return False
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Every property change on the current SearchData is persisted at once, unless Refreshing
        ''' is set.
        ''' </summary>
        Private Sub SearchDataChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            SaveSearchSettings()
        End Sub

    End Class

End Namespace
