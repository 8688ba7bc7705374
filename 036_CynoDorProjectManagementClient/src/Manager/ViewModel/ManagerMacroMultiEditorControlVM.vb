' Drives the editor for a multieditor macro. It binds one table relation (link) to the selected
' macro and exposes that macro's display settings, which are kept as serialized MultiEditorData in
' the macro's Text. Selecting a macro runs RefreshMultiEditor, which loads the relation from the
' data store and copies the deserialized settings into the properties while Refreshing is set, so
' the setters do not write back. Outside a refresh, every settings setter calls
' SaveMultieditorSettings, which reserializes all values and passes the macro to the data store.
' Choosing a link goes through the link manager dialog, ValidateTablerelation and
' SaveMacroTableRelation, and then the settings are reset to defaults and saved once.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Types
Imports CynoDor.Project.Management.Shared.Types.Search
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Manager.View
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Project.Management.Client.EditorData
Imports CynoDor.Extensions
Imports CynoDor.SharedUI.Commands

Namespace Manager.ViewModel

    Public Class ManagerMacroMultiEditorControlVM
        Inherits ManagerMacroBaseControlVM

#Region "Fields"

        ''' <summary>
        ''' Prefix for the column-manager button captions; the lazy getters and SetLinkAndButtonText
        ''' put it above a table name, separated by a line break.
        ''' </summary>
        Private Const Spaltenmanagerstring As String = "Spaltenmanager"
        ''' <summary>
        ''' The link bound to the selected macro, or Nothing when it has none; it is assigned
        ''' through the MacroTableRelation property so that the captions and the card type list
        ''' follow it.
        ''' </summary>
        Private _macroTableRelation As TableRelation
        Private _linkText As String
        Private _buttonSourcetableText As String
        Private _buttonTargettableText As String
        ''' <summary>
        ''' Stored card type; the FileCard property wraps it in a new FileCardTypeVM on each read.
        ''' </summary>
        Private _fileCard As MultiEditorData.FileCardType
        ''' <summary>
        ''' Built lazily by FileCardTypes and reset to Nothing whenever the relation changes, so the
        ''' offered types match the current relation type.
        ''' </summary>
        Private _fileCardTypes As List(Of FileCardTypeVM)
        Private _fileCardLayoutEnabled As Boolean
        Private _textWidth As Integer
        Private _fieldLength As Integer
        ''' <summary>
        ''' Starts at 1, the same value that ColumnSelected substitutes for 0.
        ''' </summary>
        Private _columnSelected As Integer = 1
        Private _columnList As ObservableCollection(Of Integer)
        ''' <summary>
        ''' Comma-separated 1-based column numbers produced by the memo field chooser, e.g. "1,4";
        ''' empty means no memo field is chosen.
        ''' </summary>
        Private _memoField As String = ""
        Private _columnHeightAutomatic As Boolean
        Private _autoMenu As Boolean

        ' Property Changing Fields
        Private Property Refreshing As Boolean

#End Region

        Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.Multieditor

#Region "Properties"

        Public Overrides Property TopicID As Integer = 20040

        Public Overrides Property DetailsControl As ContentControl = New MacroMultiEditorContentControl

        Public Overrides Property OverwriteCommandVisible As Visibility = Visibility.Collapsed

        ''' <summary>
        ''' The setter keeps dependent state in step. It rewrites the link and button captions and
        ''' drops the cached card type list so it is rebuilt for the new relation. It also notifies
        ''' EditContentDetailsEnabled, which depends only on whether a relation is set.
        ''' </summary>
        Private Property MacroTableRelation As TableRelation
            Get
                Return _macroTableRelation
            End Get
            Set(value As TableRelation)
                _macroTableRelation = value
                SetLinkAndButtonText()
                FileCardTypes = Nothing
                RaisePropertyChanged(Function() MacroTableRelation)
                RaisePropertyChanged(Function() EditContentDetailsEnabled)
            End Set
        End Property

        ''' <summary>
        ''' In the User context, only an owner of the source table's group may change its column
        ''' settings; in every other context this is allowed. MacroTableRelation is read without a
        ''' null check, so this is used only behind CanOpenSourceColumns.
        ''' </summary>
        Private ReadOnly Property SourceTableModify As Boolean
            Get
                Select Case ContextType
                    Case ContextType.User
                        Return User.IsNotNull() AndAlso MacroTableRelation.SourceTable.Group.GetGroupUserState(User) = GroupUserState.Owner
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
                        Return User.IsNotNull AndAlso MacroTableRelation.DestinationTable.Group.GetGroupUserState(User) = GroupUserState.Owner
                    Case Else
                        Return True
                End Select
            End Get
        End Property

        ''' <summary>
        ''' A null or empty value is replaced by the default caption on the next read, so the bound
        ''' button never shows empty text.
        ''' </summary>
        Public Property LinkText As String
            Get
                If String.IsNullOrEmpty(_linkText) Then
                    _linkText = "Verknüpfung festlegen"
                End If
                Return _linkText
            End Get
            Set(value As String)
                _linkText = value
                RaisePropertyChanged(Function() LinkText)
            End Set
        End Property

        ''' <summary>
        ''' Like LinkText, this falls back to the generic caption when empty; SetLinkAndButtonText
        ''' replaces it with the source table name once a link is bound.
        ''' </summary>
        Public Property ButtonSourcetableText As String
            Get
                If String.IsNullOrEmpty(_buttonSourcetableText) Then
                    _buttonSourcetableText = $"{Spaltenmanagerstring}{Environment.NewLine}Basistabelle"
                End If
                Return _buttonSourcetableText
            End Get
            Set(value As String)
                _buttonSourcetableText = value
                RaisePropertyChanged(Function() ButtonSourcetableText)
            End Set
        End Property

        ''' <summary>
        ''' Falls back to the generic destination caption; for a relation of a table to itself,
        ''' SetLinkAndButtonText sets it to "Nicht verfügbar".
        ''' </summary>
        Public Property ButtonTargettableText As String
            Get
                If String.IsNullOrEmpty(_buttonTargettableText) Then
                    _buttonTargettableText = $"{Spaltenmanagerstring}{Environment.NewLine}Verknüpfungstabelle"
                End If
                Return _buttonTargettableText
            End Get
            Set(value As String)
                _buttonTargettableText = value
                RaisePropertyChanged(Function() ButtonTargettableText)
            End Set
        End Property

        ''' <summary>
        ''' Karteikartenliste
        ''' </summary>
        Public Property FileCard As FileCardTypeVM
            Get
                Return New FileCardTypeVM(_fileCard)
            End Get
            Set(newType As FileCardTypeVM)
                ' Nothing, or a type rejected by ValidateFileCardType, falls back to automatic.
                ' For example, linkfile chosen for a relation whose type is not Join stores
                ' automatic.
                If (newType.IsNull OrElse Not ValidateFileCardType(newType.FileCardType)) Then
                    _fileCard = MultiEditorData.FileCardType.automatic
                Else
                    _fileCard = newType.FileCardType
                End If
                ' Runs before the save, so the stored data already reflects the layout flag and
                ' any settings reset for a non-automatic type.
                SetFileCardLayoutDisable()
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() FileCard)
            End Set
        End Property

        Public Property FileCardTypes As List(Of FileCardTypeVM)
            Get
                ' The list always offers automatic and folder; linkfile is added only when a
                ' relation is bound and its type is Join.
                If _fileCardTypes.IsNull Then
                    _fileCardTypes = New List(Of FileCardTypeVM) From {
                        New FileCardTypeVM(MultiEditorData.FileCardType.automatic),
                        New FileCardTypeVM(MultiEditorData.FileCardType.folder)
                        }

                    If MacroTableRelation.IsNotNull AndAlso MacroTableRelation.RelationType = LinkType.Join.GetEnumName Then
                        _fileCardTypes.Add(New FileCardTypeVM(MultiEditorData.FileCardType.linkfile))
                    End If
                End If
                Return _fileCardTypes
            End Get
            Set(list As List(Of FileCardTypeVM))
                _fileCardTypes = list
                RaisePropertyChanged(Function() FileCardTypes)
            End Set
        End Property

        ''' <summary>
        ''' This flag is not part of the serialized MultiEditorData, yet its setter still triggers a
        ''' full save of the other settings.
        ''' </summary>
        Public Property FileCardLayoutEnabled As Boolean
            Get
                Return _fileCardLayoutEnabled
            End Get
            Set(value As Boolean)
                _fileCardLayoutEnabled = value
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() FileCardLayoutEnabled)
            End Set
        End Property

        ''' <summary>
        ''' Ist der Bearbeitungsbereich des Multieditors aktiviert.
        ''' </summary>
        Public ReadOnly Property EditContentDetailsEnabled As Boolean
            Get
                Return MacroTableRelation.IsNotNull
            End Get
        End Property

        ''' <summary>
        ''' Textbreite
        ''' </summary>
        Public Property TextWidth As Integer
            Get
                Return _textWidth
            End Get
            Set(value As Integer)
                _textWidth = value
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() TextWidth)
            End Set
        End Property

        ''' <summary>
        ''' Länge des Anzeigefelds
        ''' </summary>
        Public Property FieldLength As Integer
            Get
                Return _fieldLength
            End Get
            Set(value As Integer)
                ' Stored under FieldWidth in the serialized settings.
                _fieldLength = value
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() FieldLength)
            End Set
        End Property

        ''' <summary>
        ''' Anzahl der Datei-Spalten.
        ''' </summary>
        Public Property ColumnSelected As Integer
            Get
                Return _columnSelected
            End Get
            Set(value As Integer)
                ' 0 is treated as 1, so resets that assign 0 end at one column. A value not yet
                ' offered is appended to ColumnList: for example, 6 turns {1,2,3,4} into
                ' {1,2,3,4,6}, so the bound selection always has a matching entry.
                If value = 0 Then value = 1
                _columnSelected = value
                If Not ColumnList.Contains(_columnSelected) Then ColumnList.Add(_columnSelected)
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() ColumnSelected)
            End Set
        End Property

        ''' <summary>
        ''' Liste der möglichen Datei-Spalten.
        ''' </summary>
        Public Property ColumnList As ObservableCollection(Of Integer)
            Get
                ' Created on first read with the choices 1 to 4.
                If _columnList Is Nothing Then _columnList = New ObservableCollection(Of Integer) From {1, 2, 3, 4}
                Return _columnList
            End Get
            Set(value As ObservableCollection(Of Integer))
                _columnList = value
                RaisePropertyChanged(Function() ColumnList)
            End Set
        End Property

        ''' <summary>
        ''' String mit allen ausgewählten Memofeldern.
        ''' </summary>
        Private Property MemoField As String
            Get
                Return _memoField
            End Get
            Set(value As String)
                _memoField = value
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() MemoField)
                ' HasMemoField is derived from the backing field, so its binding is notified
                ' together with MemoField.
                RaisePropertyChanged(Function() HasMemoField)
            End Set
        End Property

        ''' <summary>
        ''' Gibt an, ob der MemoField-String Einträge besitzt.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property HasMemoField As Boolean
            Get
                Return _memoField.IsNotEmpty
            End Get
        End Property

        ''' <summary>
        ''' Gibt an, ob die Spaltenhöhe automatisch bestimmt wird.
        ''' </summary>
        ''' <returns></returns>
        Public Property ColumnHeightAutomatic As Boolean
            Get
                Return _columnHeightAutomatic
            End Get
            Set(value As Boolean)
                _columnHeightAutomatic = value
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() ColumnHeightAutomatic)
            End Set
        End Property

        ''' <summary>
        ''' Gibt an, ob das Menü automatisch eingeblendet wird.
        ''' </summary>
        Public Property AutoMenu As Boolean
            Get
                Return _autoMenu
            End Get
            Set(value As Boolean)
                _autoMenu = value
                SaveMultieditorSettings()
                RaisePropertyChanged(Function() AutoMenu)
            End Set
        End Property

        Public Overrides Property ColumnGroupFolderVisible As Visibility = Visibility.Collapsed
        Public Overrides Property ColumnGroupVisible As Visibility = Visibility.Collapsed
        Public Overrides Property ColumnMenuVisible As Visibility = Visibility.Collapsed
        Public Overrides Property ColumnButtonPadVisible As Visibility = Visibility.Collapsed
        Public Overrides Property ColumnButtonPadIconVisible As Visibility = Visibility.Collapsed
        Public Overrides Property ColumnSortVisible As Visibility = Visibility.Collapsed

#End Region

#Region "ManagerCommand"

        Protected Overrides Sub AddItem()
            ' Adding a macro goes through the link manager in add mode, so AddMacro is reached
            ' only after a link is confirmed and validated.
            ExecuteOpenLinkManagerCommand(True)
        End Sub

#End Region

#Region "Commands"

#Region "OpenMemoFieldChooserCommand"

        Public ReadOnly Property OpenMemoFieldChooserCommand As System.Windows.Input.ICommand
            Get
                ' Always executable; a missing relation is handled inside the command with a
                ' message instead.
                If _openMemoFieldChooserCommand.IsNull Then _openMemoFieldChooserCommand = New ViewModelCommand(Of ManagerMacroMultiEditorControlVM)(Me, Function() True, AddressOf ExecuteOpenMemoFieldChooserCommand)
                Return _openMemoFieldChooserCommand
            End Get
        End Property

        Private _openMemoFieldChooserCommand As System.Windows.Input.ICommand

        ''' <summary>
        ''' Öffnet den Dialog zur Auswahl der Memofelder.
        ''' </summary>
        Private Sub ExecuteOpenMemoFieldChooserCommand()
            ' The chooser lists columns of the destination table, so a bound relation is required.
            If (MacroTableRelation Is Nothing) Then
                MsgBox("Es wurde noch keine Verknüpfung ausgewählt. Bitte wählen Sie zuerst eine Verknüpfung aus.")
                Return
            End If

            Dim view As New MemoFieldChooser()
            If (Owner.IsNotNull()) Then view.Owner = Window.GetWindow(Owner)

            Dim foundItem As Boolean = False
            ' Only char columns of length 254 from the destination table are offered; foundItem
            ' records whether at least one was added.
            For Each c As ColumnInfo In ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetTable(MacroTableRelation.DestinationTable.TableID).Columns().Where(Function(c1) IsText254Column(c1))
                foundItem = True
                view.ViewModel.SourceColumns.Add(c)
            Next

            If foundItem = False Then
                Dim msgString As String = $"Es gibt in der Tabelle {MacroTableRelation.DestinationTable.DisplayName} keine Spalte vom Typ Char mit einer Länge von 254"
                MsgBox(msgString)
                Return
            Else
                ' Preselects the columns already named in MemoField.
                view.ViewModel.SetDestinationColumns(MemoField)
            End If


            If view.ShowDialog.GetValueOrDefault Then
                ' Only a confirmed dialog rebuilds MemoField from the chooser's
                ' destination list. The list becomes comma-separated 1-based column
                ' numbers, e.g. SequenceNumber 0 and 3 give "1,4". An empty list gives "", and
                ' HasMemoField then turns False.
                MemoField = view.ViewModel.DestinationColumns.Aggregate("", Function(current, c) current & CStr(c.SequenceNumber + 1) & ",").TrimEnd(","c)
            End If
        End Sub

#End Region

#Region "OpenLinkManagerCommand"

        Public Property OpenLinkManagerCommand As System.Windows.Input.ICommand
            Get
                ' Enabled only while a macro is selected; this command runs in edit mode, with
                ' addNewMacro False.
                If _openLinkManagerCommand.IsNull Then _openLinkManagerCommand = New ViewModelCommand(Of ManagerMacroMultiEditorControlVM)(Me, AddressOf CanOpenLinkManager, Sub() ExecuteOpenLinkManagerCommand())
                Return _openLinkManagerCommand
            End Get
            Set(value As System.Windows.Input.ICommand)
                _openLinkManagerCommand = value
            End Set
        End Property

        Private _openLinkManagerCommand As System.Windows.Input.ICommand

        ''' <summary>
        ''' Opens the link manager and binds the chosen link to the macro. With addNewMacro True, it
        ''' first calls AddMacro; otherwise it rebinds the selected macro.
        ''' </summary>
        Private Sub ExecuteOpenLinkManagerCommand(Optional addNewMacro As Boolean = False)

            Dim result As TableRelationVM = Nothing
            Dim linkManager = New LinkManagerWindow

            If (Owner.IsNotNull()) Then linkManager.Owner = Window.GetWindow(Owner)

            ' The dialog receives the same context, user and groups as this view, so it works in
            ' the same scope.
            linkManager.ViewModel.ContextType = ContextType

            If User.IsNotNull Then linkManager.ViewModel.User = User
            If Groups.IsNotNull() Then linkManager.ViewModel.Groups = Groups

            linkManager.Refresh()
            ' In edit mode the current link is preselected; in add mode nothing is preselected.
            If MacroTableRelation.IsNotNull AndAlso Not addNewMacro Then linkManager.ViewModel.SelectTableRelation(MacroTableRelation.TableRelationID)

            If linkManager.ShowDialog.GetValueOrDefault Then
                result = linkManager.ViewModel.SelectedTableRelation
            End If

            ' A result is applied only if the dialog was confirmed with a selection, and
            ' ValidateTablerelation accepts it, and one of these holds: a macro is being added, no
            ' link is bound yet, or a different link was chosen. Reselecting the current link in
            ' edit mode changes nothing.
            If result.IsNotNull AndAlso (addNewMacro OrElse Not MacroTableRelation.IsNotNull OrElse Not result.TableRelation.IsEqual(MacroTableRelation)) AndAlso ValidateTablerelation(result) Then

                ' The group passed to AddMacro is the first group of this view, or the source
                ' table's group when the view has none.
                Dim selectedGroup = If(Groups.IsNotEmpty, Groups.First, result.TableRelation.SourceTable.Group)

                If addNewMacro Then AddMacro("", "", selectedGroup)

                ' Must run before MacroTableRelation is replaced, because SaveMacroTableRelation
                ' compares the old relation's groups with the new ones.
                SaveMacroTableRelation(result.TableRelation)

                MacroTableRelation = result.TableRelation

                ' Defaults are assigned with saving suppressed and then written in one save,
                ' instead of one save per property.
                Refreshing = True
                SetStandardValues()
                Refreshing = False
                SaveMultieditorSettings()
            End If
        End Sub

        Private Function CanOpenLinkManager() As Boolean
            If SelectedMacro.IsNull Then Return False Else Return True
        End Function

#End Region

#Region "OpenSourceColumnsCommand"

        Public ReadOnly Property OpenSourceColumnsCommand As System.Windows.Input.ICommand
            Get
                If _openSourceColumnsCommand.IsNull Then _openSourceColumnsCommand = New ViewModelCommand(Of ManagerMacroMultiEditorControlVM)(Me, AddressOf CanOpenSourceColumns, AddressOf ExecuteOpenSourceColumnsCommand)
                Return _openSourceColumnsCommand
            End Get
        End Property

        Private _openSourceColumnsCommand As System.Windows.Input.ICommand

        Private Function CanOpenSourceColumns() As Boolean
            ' Source column settings can be opened only while a link is bound.
            If MacroTableRelation.IsNull Then Return False Else Return True
        End Function

        Private Sub ExecuteOpenSourceColumnsCommand()
            Dim columnsettings = New MultiEditorColumnSettings

            If Owner.IsNotNull Then columnsettings.Owner = Window.GetWindow(Owner)

            columnsettings.Title = $"Spalteneinstellungen zu {MacroTableRelation.SourceTable.DisplayName}"
            ' The dialog edits the table loaded from the data store by its ID, and HasModify
            ' limits changes to what SourceTableModify allows.
            columnsettings.ColumnSettings.SelectedTable = New TableTreeViewItem(ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetTable(MacroTableRelation.SourceTable.TableID), Nothing)
            columnsettings.ColumnSettings.HasModify = SourceTableModify
            columnsettings.ShowDialog()

        End Sub

#End Region

#Region "OpenTargetColumnsCommand"

        Public ReadOnly Property OpenTargetColumnsCommand As System.Windows.Input.ICommand
            Get
                If _openTargetColumnsCommand.IsNull Then _openTargetColumnsCommand = New ViewModelCommand(Of ManagerMacroMultiEditorControlVM)(Me, AddressOf CanOpenTargetColumns, AddressOf ExecuteOpenTargetColumnsCommand)
                Return _openTargetColumnsCommand
            End Get
        End Property

        Private _openTargetColumnsCommand As System.Windows.Input.ICommand

        Private Function CanOpenTargetColumns() As Boolean
            ' Disabled for a relation of a table to itself, where the destination is the source
            ' table; this matches the "Nicht verfügbar" caption.
            If MacroTableRelation.IsNull Then Return False Else Return Not MacroTableRelation.SourceTable.Equals(MacroTableRelation.DestinationTable)
        End Function

        Private Sub ExecuteOpenTargetColumnsCommand()
            Dim columnsettings = New MultiEditorColumnSettings

            If Owner.IsNotNull Then columnsettings.Owner = Window.GetWindow(Owner)

            columnsettings.Title = $"Spalteneinstellungen zu {MacroTableRelation.DestinationTable.DisplayName}"
            columnsettings.ColumnSettings.SelectedTable = New TableTreeViewItem(ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.GetTable(MacroTableRelation.DestinationTable.TableID), Nothing)
            columnsettings.ColumnSettings.HasModify = TargetTableModify
            columnsettings.ShowDialog()
        End Sub

#End Region

#End Region

        Private Function IsText254Column(column As ColumnInfo) As Boolean
            ' Accepts only columns whose DataType matches "char" and whose length is exactly 254;
            ' a char column of length 255 is rejected.
            If column.DataType.IsEqual("char", True) AndAlso column.DataTypeLength = 254 Then
                Return True
            End If
            Return False
        End Function

        Private Sub SetFileCardLayoutDisable()
            ' Automatic enables the layout settings. Any other type disables them and resets the
            ' remaining settings to their defaults.
            If FileCard.FileCardType = MultiEditorData.FileCardType.automatic Then
                FileCardLayoutEnabled = True
            Else
                FileCardLayoutEnabled = False
                SetFileCardDefaultValues()
            End If
        End Sub

        ''' <summary>
        ''' Resets every stored setting; ColumnSelected 0 becomes 1 in its setter. Setting FileCard
        ''' last also sets FileCardLayoutEnabled to True. Each assignment saves unless Refreshing is
        ''' set, as ExecuteOpenLinkManagerCommand does around this call.
        ''' </summary>
        Private Sub SetStandardValues()
            AutoMenu = False
            ColumnHeightAutomatic = False
            ColumnSelected = 0
            FieldLength = 0
            MemoField = String.Empty
            TextWidth = 0

            FileCard = New FileCardTypeVM(MultiEditorData.FileCardType.automatic)
        End Sub

        ''' <summary>
        ''' Same values as SetStandardValues but leaves FileCard untouched, since it is called from
        ''' the FileCard setter itself.
        ''' </summary>
        Private Sub SetFileCardDefaultValues()
            AutoMenu = False
            ColumnHeightAutomatic = False
            ColumnSelected = 0
            FieldLength = 0
            MemoField = String.Empty
            TextWidth = 0
        End Sub

        Protected Overrides Sub SelectedMacroChanged(macroVM As MacroVM)
            ' Every macro selection reloads the link and all settings.
            RefreshMultiEditor()
        End Sub

#Region "Refresh"

        ''' <summary>
        ''' Aktualisiert alle Werte im Multieditor.
        ''' </summary>
        Private Sub RefreshMultiEditor()
            ' Refreshing keeps the assignments below from writing back to the macro while its
            ' stored settings are being read.
            Refreshing = True
            RefreshMacroTableRelation()
            If SelectedMacro.IsNotNull AndAlso SelectedMacro.Macro.IsNotNull Then
                Dim jsonwurzel = MultiEditorData.Deserialize(SelectedMacro.Text)
                ' When Deserialize returns Nothing, the defaults are applied and Refreshing is
                ' cleared before one save, so the macro then carries a complete settings text.
                If jsonwurzel.IsNull Then
                    SetStandardValues()
                    Refreshing = False
                    SaveMultieditorSettings()
                Else
                    ' Order matters here. Assigning a non-automatic FileCard resets AutoMenu,
                    ' ColumnHeightAutomatic, ColumnSelected and FieldLength to defaults, so in
                    ' that case only MemoField and TextWidth, assigned after it, keep their stored
                    ' values.
                    With jsonwurzel
                        AutoMenu = .AutoMenu
                        ColumnHeightAutomatic = .ColumnHeightAutomatic
                        ColumnSelected = .ColumnSelected
                        FieldLength = .FieldWidth
                        FileCard = New FileCardTypeVM(.FileCard)
                        MemoField = .MemoField
                        TextWidth = .TextWidth
                    End With
                End If
            Else
                ' With no macro the defaults are shown; nothing is saved, since
                ' SaveMultieditorSettings also requires a macro.
                SetStandardValues()
            End If
            Refreshing = False
            SetLinkAndButtonText()
        End Sub

        ''' <summary>
        ''' Lädt die MacroTableRelation und spedichert diese.
        ''' </summary>
        Private Sub RefreshMacroTableRelation()
            ' Without a macro or macro ID the relation is cleared, which also restores the generic
            ' captions through the property setter.
            If (SelectedMacro.IsNull OrElse SelectedMacro.Macro.IsNull OrElse SelectedMacro.Macro.MacroID.IsNull) Then
                MacroTableRelation = Nothing
                Return
            End If
            Using dbManager As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                Dim temp = dbManager.GetUserMacroWithTableRelations(SelectedMacro.Macro.MacroID)
                ' A macro with no stored relation record yields Nothing.
                MacroTableRelation = If(temp.IsNotNull, temp.TableRelation, Nothing)
            End Using
        End Sub

        ''' <summary>
        ''' Speichert alle Einstellungen des Multieditors
        ''' </summary>
        Private Sub SaveMultieditorSettings()
            ' Writes only for a selected macro and outside a refresh. All settings are serialized
            ' together each time, so changing one property stores the complete current state.
            If SelectedMacro.IsNotNull AndAlso SelectedMacro.Macro.IsNotNull Then
                If Not Refreshing Then
                    Using dbmanager As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                        Dim jsontext = New MultiEditorData() With {
                            .FileCard = Me.FileCard.FileCardType, .TextWidth = Me.TextWidth, .FieldWidth = Me.FieldLength,
                            .MemoField = MemoField, .ColumnHeightAutomatic = ColumnHeightAutomatic, .ColumnSelected = ColumnSelected,
                            .AutoMenu = AutoMenu
                        }.Serialize()
                        ' The serialized text replaces the macro's Text, the same field that
                        ' RefreshMultiEditor deserializes.
                        SelectedMacro.Macro.Text = jsontext
                        dbmanager.SaveMacroChanges(SelectedMacro.Macro, True)
                    End Using
                End If
            End If
        End Sub

        ''' <summary>
        ''' Speichert die Verknüpfung des Makros und führt alle Datenbankänderungen, die bei einem änderung des Verknüpfungstyps anfallen aus.
        ''' </summary>
        ''' <param name="newTableRelation">Neue gewählte TableRelation.</param>
        Private Sub SaveMacroTableRelation(newTableRelation As TableRelation)
            Using providerBL As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                If newTableRelation.IsNotNull Then
                    ' A self relation names the macro after the source table; any other relation
                    ' is named "Source -> Destination", e.g. tables A and B give "A -> B".
                    If newTableRelation.RelationType = LinkType.Self.ToString Then
                        SelectedMacro.Name = newTableRelation.SourceTable.DisplayName
                    Else
                        SelectedMacro.Name = $"{newTableRelation.SourceTable.DisplayName} -> {newTableRelation.DestinationTable.DisplayName}"
                    End If
                End If
                providerBL.UpdateMacro(SelectedMacro.Macro, NameOf(SelectedMacro.Macro.Name))
                ' After the name, the new relation ID is written for the macro.
                providerBL.UpdateMacro(SelectedMacro.Macro.MacroID, newTableRelation.TableRelationID)

                ' Lösche die GroupMacros, wenn es eine andere Verknüpfung und eine ant. Gruppen hat
                If MacroTableRelation.IsNotNull AndAlso Not newTableRelation.TableRelationID.Equals(MacroTableRelation.TableRelationID) Then
                    ' DeleteGroupMacro is called only for old groups that the new relation no
                    ' longer uses. For example, old source group 3 and new source group 5 leads to
                    ' a call for group 3, while an unchanged group is left alone.
                    If Not MacroTableRelation.SourceTable.Group.GroupID = newTableRelation.SourceTable.Group.GroupID Then _
                        providerBL.DeleteGroupMacro(MacroTableRelation.SourceTable.Group.GroupID, SelectedMacro.Macro.MacroID)
                    If Not MacroTableRelation.DestinationTable.Group.GroupID = newTableRelation.DestinationTable.Group.GroupID Then _
                        providerBL.DeleteGroupMacro(MacroTableRelation.DestinationTable.Group.GroupID, SelectedMacro.Macro.MacroID)
                End If

                ' UpdateMacroGroupMacro is then called for both groups of the new relation; when
                ' both tables share one group, both calls receive that group.
                providerBL.UpdateMacroGroupMacro(SelectedMacro.Macro, newTableRelation.SourceTable.Group)
                providerBL.UpdateMacroGroupMacro(SelectedMacro.Macro, newTableRelation.DestinationTable.Group)
                ' Reloads the macro view model and then the relation from the data store, so both
                ' reflect the saved state.
                SelectedMacro.ReloadMacro()
            End Using
            RefreshMacroTableRelation()
        End Sub

        ''' <summary>
        ''' Setzt den Text für den Verknüpfungsbutton, Spaltenbutton und den Button der Basistabelle.
        ''' </summary>
        Private Sub SetLinkAndButtonText()
            ' Three cases: a self relation shows only the source name and marks the destination
            ' button unavailable; a relation between two tables shows both names on three lines;
            ' no relation restores the generic captions.
            If MacroTableRelation.IsNotNull Then
                If MacroTableRelation.SourceTable.Equals(MacroTableRelation.DestinationTable) Then
                    LinkText = $"{MacroTableRelation.SourceTable.DisplayName}"
                    ButtonSourcetableText = $"{Spaltenmanagerstring}{Environment.NewLine}{MacroTableRelation.SourceTable.DisplayName}"
                    ButtonTargettableText = "Nicht verfügbar"
                Else
                    LinkText = $"{MacroTableRelation.SourceTable.DisplayName}{Environment.NewLine}verknüpft mit{Environment.NewLine}{MacroTableRelation.DestinationTable.DisplayName}"
                    ButtonSourcetableText = $"{Spaltenmanagerstring}{Environment.NewLine}{MacroTableRelation.SourceTable.DisplayName}"
                    ButtonTargettableText = $"{Spaltenmanagerstring}{Environment.NewLine}{MacroTableRelation.DestinationTable.DisplayName}"
                End If
            Else
                LinkText = "Verknüpfung festlegen"
                ButtonSourcetableText = $"{Spaltenmanagerstring}{Environment.NewLine}{"Basistabelle"}"
                ButtonTargettableText = $"{Spaltenmanagerstring}{Environment.NewLine}{"Verknüpfungstabelle"}"
            End If
        End Sub

#End Region


#Region "Validation"

        ''' <summary>
        ''' Überprüft, ob der neu gewählte Kartentyp gültig ist.
        ''' </summary>
        ''' <param name="typ">Neuer Kartentyp.</param>
        ''' <returns>True, wenn der Kartentyp gültig ist oder eingestellt werden darf.</returns>
        Private Function ValidateFileCardType(typ As MultiEditorData.FileCardType) As Boolean
            ' Only linkfile can be refused with a message; unknown values return False, and the
            ' FileCard setter then falls back to automatic.
            Select Case typ
                Case MultiEditorData.FileCardType.automatic
                    Return True
                Case MultiEditorData.FileCardType.linkfile
                    ' With no relation, or an empty relation type, linkfile is accepted; only a
                    ' set type other than Join shows a message and is refused.
                    If MacroTableRelation.IsNotNull Then                                                        ' Eigene Spalten kann nur eingestellt werden, wenn eine Dokumentenverknüpfung existiert.
                        If Not String.IsNullOrEmpty(MacroTableRelation.RelationType) Then
                            If MacroTableRelation.RelationType.IsEqual(LinkType.Join.ToString, True) Then       ' Dokumentenverwaltung funktioniert nur bei Join-Verknüpfung
                                Return True
                            Else
                                MsgBox("Die Dokumentenvewaltung funktioniert nur mit dem Verknüpfungstyp Join. Karteikartentyp wird wieder auf automatisch gesetzt.")
                                Return False
                            End If
                        End If
                        Return True
                    Else
                        Return True
                    End If
                Case MultiEditorData.FileCardType.folder
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Überprüft, ob die angegebene Verknüpfung valide ist.
        ''' </summary>
        ''' <param name="newrel">Neue Verknüpfung.</param>
        ''' <returns>True, wenn eine änderung der Verknüpfung möglich ist.</returns>
        Private Function ValidateTablerelation(newrel As TableRelationVM) As Boolean
            With newrel
                ' An IsValid of Nothing counts as invalid.
                If Not .IsValid.GetValueOrDefault Then
                    MessageBoxWarning($"Die Verknüpfung ist nicht valide.{Environment.NewLine}Bitte wählen Sie eine andere Verknüpfung aus.")
                    Return False
                End If
                Select Case ContextType
                    ' In a group context exactly one group must be present, and it must own the
                    ' source or destination table of the link.
                    Case ContextType.Group
                        If Groups.IsNotNull AndAlso Groups.Count = 1 Then
                            If Groups.First().GroupID.Equals(.SourceTable.Table.Group.GroupID) OrElse Groups.First().GroupID.Equals(.DestinationTable.Table.Group.GroupID) Then
                                Return True
                            End If
                        End If
                        MessageBoxWarning($"Die Verknüpfung ist in dieser Gruppe nicht enthalten.{Environment.NewLine}Bitte wählen Sie eine andere Verknüpfung aus.")
                        Return False
                    Case ContextType.GroupFolder
                        ' In a group folder context, any of the folder's groups owning either
                        ' table is enough.
                        If Groups.IsNotEmpty Then
                            If Groups.Any(Function(grp) grp.GroupID.Equals(.SourceTable.Table.Group.GroupID) OrElse grp.GroupID.Equals(.DestinationTable.Table.Group.GroupID)) Then
                                Return True
                            End If
                        End If
                        MessageBoxWarning($"Die Verknüpfung ist in keiner Gruppe dieses Ordners enthalten.{Environment.NewLine}Bitte wählen Sie eine andere Verknüpfung aus.")
                        Return False
                End Select
            End With
            ' Other contexts accept every link that passed the IsValid check.
            Return True
        End Function

#End Region

    End Class

End Namespace
