' Edits multi-SQL macros, each bound to one table relation picked in a link manager dialog and
' carrying a dialog width serialized into the macro text. Selecting a macro runs
' RefreshMultiSqlEditor, which reloads the relation from the data store and then reads or seeds
' the width. Setting either property raises change notifications, and setting the width also
' writes it straight back to the store. Picking a relation goes through
' ExecuteOpenLinkManagerCommand, then ValidateTablerelation, then SaveMacroTableRelation, which
' renames the macro and moves its group assignments to the relation's source and destination table
' groups. SelectedMacro is the shared state that each of these steps reads and writes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Cache
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Project.Management.Shared.Types.Search
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel

Namespace Manager.ViewModel
    Public Class ManagerMacroMultiSqlControlVM
        Inherits ManagerMacroBaseControlVM

#Region " Properties "

        Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.MultiSql
        Public Overrides Property TopicID As Integer = 20010
        Public Overrides Property DetailsControl As ContentControl = New MacroMultiSQLContentControl
        Public Overrides Property OverwriteCommandVisible As Visibility = Visibility.Collapsed

        ''' <summary>
        ''' Current relation of the selected macro, or Nothing when there is no macro or no stored
        ''' relation. Assigning clears LinkText so the next read rebuilds the button text. It also
        ''' notifies EditContentDetailsEnabled, which is derived from this value.
        ''' </summary>
        Private Property MacroTableRelation As TableRelation
            Get
                Return _macroTableRelation
            End Get
            Set(ByVal value As TableRelation)
                _macroTableRelation = value

                LinkText = ""

                RaisePropertyChanged(Function() MacroTableRelation)
                RaisePropertyChanged(Function() EditContentDetailsEnabled)
            End Set
        End Property
        Private _macroTableRelation As TableRelation

        ''' <summary>
        ''' The button text is computed lazily: a null or empty cache is filled from
        ''' GetLinkButtonText on read. Assigning an empty string therefore forces a rebuild on the
        ''' next read.
        ''' </summary>
        Public Property LinkText As String
            Get
                If String.IsNullOrEmpty(_linkText) Then
                    _linkText = GetLinkButtonText()
                End If

                Return _linkText
            End Get
            Set(ByVal value As String)
                _linkText = value

                RaisePropertyChanged(Function() LinkText)
            End Set
        End Property
        Private _linkText As String

        ''' <summary>
        ''' Width of the multi-SQL dialog, Nothing when unset. Each assignment also stores the value
        ''' in the selected macro's text and saves the macro, including the assignments
        ''' RefreshMultiSqlEditor makes on every selection change. With no selected macro, the save
        ''' step does nothing.
        ''' </summary>
        Public Property DialogWidth() As Integer?
            Get
                Return _dialogWidth
            End Get
            Set(ByVal value As Integer?)
                _dialogWidth = value
                SaveMultiSqlSettings(value)
                RaisePropertyChanged(Function() DialogWidth)
            End Set
        End Property
        Private _dialogWidth As Integer?

        Public ReadOnly Property EditContentDetailsEnabled As Boolean
            Get
                Return MacroTableRelation.IsNotNull
            End Get
        End Property

#Region " Visibillity of columns "

        Public Overrides Property ColumnGroupFolderVisible As Visibility = Visibility.Collapsed
        Public Overrides Property ColumnGroupVisible As Visibility = Visibility.Collapsed
        Public Overrides Property ColumnSortVisible As Visibility = Visibility.Collapsed

#End Region

#End Region

#Region " Methods "

        ''' <summary>
        ''' Adding goes through the relation dialog in add mode, so a macro is created only once a
        ''' valid relation is picked, and never when the dialog is cancelled.
        ''' </summary>
        Protected Overrides Sub AddItem()
            ExecuteOpenLinkManagerCommand(True)
        End Sub

#End Region

#Region "Select Table Relation"

        ''' <summary>
        ''' Created on first read. It can run only while a macro is selected (CanOpenLinkManager),
        ''' and it always opens the dialog in edit mode.
        ''' </summary>
        Public Property OpenLinkManagerCommand As ICommand
            Get
                If _openLinkManagerCommand.IsNull = True Then
                    _openLinkManagerCommand = New ViewModelCommand(Of ManagerMacroMultiSqlControlVM)(Me, Function(a) CanOpenLinkManager(), Sub(a) ExecuteOpenLinkManagerCommand())
                End If

                Return _openLinkManagerCommand
            End Get
            Set(ByVal value As ICommand)
                _openLinkManagerCommand = value
            End Set
        End Property
        Private _openLinkManagerCommand As ICommand

        ''' <summary>
        ''' Shows the link manager restricted to join and base relations, passing the current
        ''' context, user and groups, and applies the picked relation. In edit mode the current
        ''' relation is preselected; in add mode nothing is preselected and a new macro is created
        ''' before saving.
        ''' </summary>
        Private Sub ExecuteOpenLinkManagerCommand(Optional ByVal addNewMacro As Boolean = False)
            Dim newRelation As TableRelationVM = Nothing
            Dim linkManager As New LinkManagerWindow()

            If Owner.IsNotNull Then
                linkManager.Owner = Window.GetWindow(Owner)
            End If

            linkManager.ViewModel.Argument = $"RelationTypeFilter={Types.Search.LinkType.Join.ToString},{Types.Search.LinkType.BaseRelations.ToString}"
            linkManager.ViewModel.ContextType = ContextType
            If User.IsNotNull Then
                linkManager.ViewModel.User = User
            End If
            If Groups.IsNotNull Then
                linkManager.ViewModel.Groups = Groups
            End If

            linkManager.ViewModel.Refresh()

            If MacroTableRelation.IsNotNull AndAlso addNewMacro = False Then
                linkManager.ViewModel.SelectTableRelation(MacroTableRelation.TableRelationID)
            End If

            ' A false or null dialog result leaves newRelation as Nothing, so nothing below runs.
            If linkManager.ShowDialog().GetValueOrDefault() = True Then
                newRelation = linkManager.ViewModel.SelectedTableRelation
            End If

            ' Acts in add mode, when there is no current relation, or when the pick differs from
            ' the current one. Picking the same relation again in edit mode changes nothing.
            If newRelation.IsNotNull AndAlso (addNewMacro OrElse (MacroTableRelation.IsNotNull = False OrElse newRelation.TableRelation.IsEqual(MacroTableRelation) = False)) Then
                If ValidateTablerelation(newRelation) = True Then
                    ' The new macro goes into the first context group when there is one, otherwise
                    ' into the group of the relation's source table.
                    Dim newMacroGrp As Group = If(Groups.IsNotEmpty, Groups.First(), newRelation.TableRelation.SourceTable.Group)
                    If addNewMacro = True Then AddMacro("", "", newMacroGrp)
                    ' The save runs before MacroTableRelation is reassigned, because
                    ' SaveMacroTableRelation compares against the old relation to drop stale group
                    ' assignments. It writes to whatever SelectedMacro is at this point, so in add
                    ' mode it follows AddMacro.
                    SaveMacroTableRelation(newRelation.TableRelation)
                    MacroTableRelation = newRelation.TableRelation
                End If
            End If
        End Sub

        Private Function CanOpenLinkManager() As Boolean
            If SelectedMacro.IsNull Then
                Return False
            End If

            Return True
        End Function

#End Region

        Protected Overrides Sub SelectedMacroChanged(macroVM As MacroVM)
            RefreshMultiSqlEditor()
        End Sub

        ''' <summary>
        ''' Reloads the relation, then reads the dialog width from the macro text. Text that does
        ''' not deserialize, such as an empty text, is replaced by default settings with no width
        ''' and read again, so the stored text is brought into the XML form.
        ''' </summary>
        Private Sub RefreshMultiSqlEditor()
            RefreshMacroTableRelation()
            If SelectedMacro.IsNotNull AndAlso SelectedMacro.Macro.IsNotNull Then
                Dim settingsData As MultiSqlData = MultiSqlData.Deserialize(SelectedMacro.Text)

                If settingsData.IsNull Then
                    'Wenn noch keine XML-Struktur vorhanden ist, wird die standard Deserialisierung ausgeführt und eine DialogWidth wird erstellt.
                    SaveMultiSqlSettings(Nothing)
                    settingsData = MultiSqlData.Deserialize(SelectedMacro.Text)
                End If

                DialogWidth = If(settingsData.IsNotNull, settingsData.DialogWidth, Nothing)
            Else
                DialogWidth = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Fetches the macro together with its relation from the data store by MacroID. A missing
        ''' selection, macro or ID, or a macro the store does not return, clears the relation.
        ''' </summary>
        Private Sub RefreshMacroTableRelation()
            If (SelectedMacro.IsNull OrElse SelectedMacro.Macro.IsNull) OrElse SelectedMacro.Macro.MacroID.IsNull Then
                MacroTableRelation = Nothing
            Else
                Using dataStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL()
                    Dim userMacro As Macro = dataStore.GetUserMacroWithTableRelations(SelectedMacro.Macro.MacroID)
                    MacroTableRelation = If(userMacro.IsNotNull, userMacro.TableRelation, Nothing)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Replaces the macro text with serialized settings that hold only the dialog width, then
        ''' saves the macro. The text is assigned only when the XML differs, but the save call runs
        ''' every time.
        ''' </summary>
        Private Sub SaveMultiSqlSettings(ByVal valDialogWidth As Integer?)
            If SelectedMacro.IsNotNull AndAlso SelectedMacro.Macro.IsNotNull Then
                Using dataStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL()
                    'XML weiterhin schreiben, da sie bei GetText erstellt und gegen die XML verglichen wird
                    Dim sqlData As New MultiSqlData With {
                            .DialogWidth = valDialogWidth
                        }
                    Dim serializedMultiSqlDataXml As String = sqlData.Serialize()

                    If SelectedMacro.Macro.Text <> serializedMultiSqlDataXml Then
                        SelectedMacro.Macro.Text = serializedMultiSqlDataXml
                    End If

                    dataStore.SaveMacroChanges(SelectedMacro.Macro, True)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Binds the selected macro to a relation: it renames the macro, stores the relation ID,
        ''' moves group assignments and reloads. For example, a join from table Parcels to Owners
        ''' names the macro "Parcels -&gt; Owners", while a base relation on Parcels names it
        ''' "Parcels".
        ''' </summary>
        Private Sub SaveMacroTableRelation(newTableRelation As TableRelation)
            Using dataStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL()
                If newTableRelation.IsNotNull Then
                    If newTableRelation.RelationType = Types.Search.LinkType.BaseRelations.ToString Then
                        SelectedMacro.Name = newTableRelation.SourceTable.DisplayName
                    Else
                        SelectedMacro.Name = $"{newTableRelation.SourceTable.DisplayName} -> {newTableRelation.DestinationTable.DisplayName}"
                    End If
                End If
                dataStore.UpdateMacro(SelectedMacro.Macro, "Name")
                dataStore.UpdateMacro(SelectedMacro.Macro.MacroID, newTableRelation.TableRelationID)

                ' Old group links are removed only when the relation ID actually changes, and only
                ' for the side whose group differs. A group shared by the old and the new relation
                ' stays assigned.
                If MacroTableRelation.IsNotNull AndAlso newTableRelation.TableRelationID.Equals(MacroTableRelation.TableRelationID) = False Then
                    'Unterschiedliche SourceTable Gruppen, die alte SourceTable Gruppe aus der Gruppenzuordnung löschen
                    If MacroTableRelation.SourceTable.Group.GroupID <> newTableRelation.SourceTable.Group.GroupID Then
                        dataStore.DeleteGroupMacro(MacroTableRelation.SourceTable.Group.GroupID, SelectedMacro.Macro.MacroID)
                    End If
                    'Unterschiedliche DestinationTable Gruppen, die alte DestinationTable Gruppe aus der Gruppenzuordnung löschen
                    If MacroTableRelation.DestinationTable.Group.GroupID <> newTableRelation.DestinationTable.Group.GroupID Then
                        dataStore.DeleteGroupMacro(MacroTableRelation.DestinationTable.Group.GroupID, SelectedMacro.Macro.MacroID)
                    End If
                End If

                ' Both new groups are linked. When source and destination share a group, the same
                ' group is passed twice.
                dataStore.UpdateMacroGroupMacro(SelectedMacro.Macro, newTableRelation.SourceTable.Group)
                dataStore.UpdateMacroGroupMacro(SelectedMacro.Macro, newTableRelation.DestinationTable.Group)

                ' The macro and its relation are re-read from the store, so the view model
                ' reflects what was saved rather than the dialog's object.
                SelectedMacro.ReloadMacro()
            End Using
            RefreshMacroTableRelation()
        End Sub

        ''' <summary>
        ''' Without a relation, the button asks the user to set one. A relation whose source and
        ''' destination tables are equal shows only that table's name; otherwise the text has three
        ''' lines: the source, "verknüpft mit", and the destination.
        ''' </summary>
        Private Function GetLinkButtonText() As String
            Dim resultString As String = "Verknüpfung festlegen"

            If MacroTableRelation.IsNotNull Then
                If MacroTableRelation.SourceTable.Equals(MacroTableRelation.DestinationTable) Then
                    resultString = $"{MacroTableRelation.SourceTable.DisplayName}"
                Else
                    resultString =
                        $"{MacroTableRelation.SourceTable.DisplayName}{Environment.NewLine}verknüpft mit{Environment.NewLine}{MacroTableRelation.DestinationTable.DisplayName}"
                End If
            End If

            Return resultString
        End Function

        ''' <summary>
        ''' Checks the picked relation and, on the first failing rule, shows a warning and returns
        ''' False. A null IsValid counts as invalid, and the type check repeats the dialog's filter.
        ''' </summary>
        Private Function ValidateTablerelation(newrel As TableRelationVM) As Boolean
            'newrel muss valide vom Typ = oder Basisverknüpfung sein + muss zum context passen
            If newrel.IsValid.GetValueOrDefault = False Then
                Helper.MessageBoxWarning($"Die Verknüpfung ist nicht valide.{Environment.NewLine}Bitte wählen Sie eine andere Verknüpfung aus.")
                Return False
            End If

            If (newrel.RelationType.Link.Equals(Types.Search.LinkType.Join) = False AndAlso
                newrel.RelationType.Link.Equals(Types.Search.LinkType.BaseRelations) = False) Then
                Helper.MessageBoxWarning(
                    $"Die Verknüpfung muss vom Typ '=' (Join) oder 'Basisverknüpfung sein!'{Environment.NewLine}Bitte wählen Sie eine andere Verknüpfung aus.")
                Return False
            End If

            ' In group context, exactly one group must be set and it must own the source or the
            ' destination table; for example, two context groups fail even if one of them matches.
            ' In a group folder, any of its groups may match. All other contexts accept every
            ' relation that passed the checks above.
            Select Case ContextType
                Case ContextType.Group

                    'Group muss Teil der Verknüpfung sein
                    If Groups.IsNotNull AndAlso Groups.Count = 1 AndAlso
                       (Groups.First().GroupID.Equals(newrel.SourceTable.Table.Group.GroupID) OrElse
                        Groups.First().GroupID.Equals(newrel.DestinationTable.Table.Group.GroupID)) Then
                        Return True
                    Else
                        Helper.MessageBoxWarning(
                            $"Die Verknüpfung ist in dieser Gruppe nicht enthalten.{Environment.NewLine}Bitte wählen Sie eine andere Verknüpfung aus.")
                        Return False
                    End If

                Case ContextType.GroupFolder

                    'eine Group von Verknüpfung muss Teil der Ordner sein
                    If Groups.IsNotEmpty AndAlso Groups.Any(Function(grp) grp.GroupID.Equals(newrel.SourceTable.Table.Group.GroupID) OrElse grp.GroupID.Equals(newrel.DestinationTable.Table.Group.GroupID)) Then
                        Return True
                    Else
                        Helper.MessageBoxWarning(
                           $"Die Verknüpfung ist in keiner Gruppe dieses Ordners enthalten.{Environment.NewLine}Bitte wählen Sie eine andere Verknüpfung aus.")
                        Return False
                    End If

                Case Else

                    Return True

            End Select
        End Function

    End Class
End Namespace
