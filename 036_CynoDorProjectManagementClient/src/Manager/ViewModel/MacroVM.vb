' Wraps one Macro data entity for WPF binding, persisting each change and exposing its content,
' group assignment, sort value and lock display. The Macro setter drives everything: it unhooks
' the old entity, hooks the new one's PropertyChanged, lazy-loads its references, builds GroupItem
' from the first group link, and records that group's ID in _oldGroupID. Entity changes flow
' through MacroPropertyChanged to the data store and are then forwarded as MacroPropertyChanced.
' Content is either the macro's own text (no FilePath) or a linked file read and written as
' Windows-1252. GroupList and MenuList are built lazily from Groups, so Groups must be set before
' they are first read.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Data
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace Manager.ViewModel
	''' <summary>
	''' VM eines Makros.
	''' </summary>
	Public Class MacroVM
		Inherits ViewModelBase
		''' <summary>
		''' zulässige Dateierweiterungen für Textmakros
		''' </summary>
		Shared ReadOnly ValidExtensions As String() = {".txt", ".style", ".theme", ".view"}

		Friend Count As Integer

		''' <summary>
		''' Kind of change made to the macro; within this class only the Name setter assigns a value
		''' (Rename).
		''' </summary>
		Public Enum ChanceType
			None
			Add
			Delete
			Rename
			AddMeMenu
			RemoveMeMenu
		End Enum

		''' <summary>
		''' Starts editable; assigning Nothing to Macro later switches IsReadonly to True.
		''' </summary>
		Public Sub New()
			IsReadonly = False
		End Sub

		''' <summary>
		''' Anzeigetyp (Makro für Administration, Benutzer, Makromenüs)
		''' </summary>
		Public Property ContextType As ContextType

		' hier z. B. löschen, umbenennen etc.
		Public Property Chance As ChanceType


		' Unterstützung für anzuzeigendes Makro
		Private _macro As Macro


		Public Property Macro As Macro
			Get
				Return _macro
			End Get
			Set
				' Detaching first stops a replaced entity from still triggering persistence
				' through this view model.
				If _macro.IsNotNull Then
					RemoveHandler _macro.PropertyChanged, AddressOf MacroPropertyChanged
				End If
				_macro = Value
				' _macro is already Nothing here, so the GroupItem reset below triggers
				' UpdateGroup, which returns at once without touching the store.
				If _macro.IsNull Then
					IsReadonly = True
					GroupItem = Nothing
				Else
					' Assigned through the field, so the read-only guard in the Sort setter does
					' not apply.
					_sort = New SortVM(Me.Macro.Sort)

					AddHandler _macro.PropertyChanged, AddressOf MacroPropertyChanged


					' Load failures are only logged, so the notifications at the end of the setter
					' are still raised.
					Try
						' Laden der Nachladeeigenschaften.
						_macro.FilePathReference.LazyLoad()
						_macro.MacroUser.LazyLoad()
						_macro.MacroUserGroup.LazyLoad()
						_macro.GroupMacro.LazyLoad()

						' Only the first group link is shown, even if the macro has several.
						If _macro.GroupMacro.Count > 0 Then
							Dim firstGroupMacro = _macro.GroupMacro.First()
							firstGroupMacro.GroupReference.LazyLoad()
							' Assigning through the property runs UpdateGroup when SetIfNotEqual
							' reports a change, so this happens before _oldGroupID is updated
							' below.
							GroupItem = New GroupTreeViewItem() With {.Group = firstGroupMacro.Group}

							If firstGroupMacro.Group.IsNotNull AndAlso firstGroupMacro.Group.GroupFolder.IsNotNull Then
								Dim itm As New GroupFolderTreeViewItem() With {.GroupFolder = firstGroupMacro.Group.GroupFolder}
								GroupItem.Parent = itm
							End If

							' Remembered so a later group change can delete exactly this
							' assignment.
							_oldGroupID = firstGroupMacro.Group.GroupID
						End If
					Catch ex As Exception
						Fehler.Protocol.Write(ex)
					End Try
				End If

				RaisePropertyChanged(Function() Macro)
				RaisePropertyChanged(Function() Name)
				RaisePropertyChanged(Function() Title)
				RaisePropertyChanged(Function() LockImageSource)
				RaisePropertyChanged(Function() LockImageTooltip)
			End Set
		End Property

		Public Event MacroPropertyChanced As MacroPropertyChancedEventHandler

		''' <summary>
		''' Gruppen des Makros
		''' </summary>
		''' <returns></returns>
		Public Property Groups As List(Of GroupVM)
			Get
				Return _groups
			End Get
			Set
				_groups = Value
				RaisePropertyChanged("Groups")
				RaisePropertyChanged("LoadedGroups")
			End Set
		End Property

		''' <summary>
		''' Only in the User context are the Group entities of Groups returned; any other context
		''' yields Nothing.
		''' </summary>
		Public ReadOnly Property LoadedGroups As List(Of Group)
			Get
				If ContextType = ContextType.User Then
					Return (From g In Groups Select g.Group).ToList()
				Else
					Return Nothing
				End If
			End Get
		End Property

		Private _groups As List(Of GroupVM)

		''' <summary>
		''' eigentliche Dateinamen des Makros
		''' </summary>
		''' <returns></returns>
		Public Property FileName As String
			Get
				' Wenn in Macro, Text nur bestimmte Dateien befinden, dann
				' Dateinamen als Macro-Name anzeigen
				Return If(Macro.IsNotNull AndAlso Not IsTextMacro, Macro.Text, Nothing)
			End Get
			Set
				' ReloadMacro replaces the entity via the Macro setter, so dependent properties
				' are recomputed from the stored state.
				Macro.Text = Value
				ReloadMacro()
			End Set
		End Property

		''' <summary>
		''' vollständiger Dateiname incl. Pfad des Makros
		''' </summary>
		''' <returns></returns>
		Public ReadOnly Property FullFileName As String
			Get
				' For a file-linked macro, Text holds the file name and FilePath resolves it to a
				' full path; text macros and a missing macro give "".
				Return If(Macro.IsNotNull AndAlso Not IsTextMacro, Macro.FilePath.GetFullName(Macro.Text), "")
			End Get
		End Property


		''' <summary>
		''' Inhalt des Macros
		''' </summary>
		Public Property Text As String
			Get
				' Three outcomes: inline text, empty when there is no file, or file contents when
				' the extension is listed, e.g. "a.STYLE" lowercases to ".style" and is read.
				If IsTextMacro Then
					Return Macro.Text
				ElseIf FullFileName.IsEmpty() Then
					Return ""
				Else
					Dim fileInfo As New FileInfo(FullFileName)

					If ValidExtensions.Contains(fileInfo.Extension.ToLower) Then
						Try
							' Code page 1252 is Windows-1252; a read failure shows a message box
							' and yields "" instead of throwing.
							Return File.ReadAllText(FullFileName, System.Text.Encoding.GetEncoding(1252))
						Catch ex As Exception
							Helper.ShowMessageBox(String.Format("Die verknüpfte Datei {0} konnte nicht gelesen werden.", FullFileName.Highlight()), "Fehler")
							Return ""
						End Try
					Else
						' Files with other extensions are not read; the path itself is shown as
						' the content.
						Return FullFileName
					End If
				End If
			End Get

			Set
				' For inline macros, changing Macro.Text is persisted by the hooked
				' MacroPropertyChanged handler when the entity reports it.
				If IsTextMacro Then
					Macro.Text = Value
				Else
					Dim fileInfo As New FileInfo(FullFileName)

					' Files with unlisted extensions are never overwritten.
					If ValidExtensions.Contains(fileInfo.Extension.ToLower) Then
						File.WriteAllText(FullFileName, Value, System.Text.Encoding.GetEncoding(1252))
					End If
				End If


				RaisePropertyChanged(Function() Text)
			End Set
		End Property
		''' <summary>
		''' Ermittelt, ob das angezeigte Makro eine Textmakro
		''' oder ein Verweis auf eine Datei ist
		''' </summary>
		Private ReadOnly Property IsTextMacro As Boolean
			Get
				' A macro without a FilePath reference keeps its content inline in Text.
				Return Macro.IsNotNull AndAlso Macro.FilePath.IsNull
			End Get
		End Property


		''' <summary>
		''' prüft, ob es sich bei der Macrodatei um eine Textdatei handelt
		''' </summary>
		''' <returns></returns>
		Public ReadOnly Property IsTextFile As Boolean
			Get
				Return Macro.IsNotNull AndAlso Not IsTextMacro AndAlso ValidExtensions.Contains(Path.GetExtension(FileName).ToLower)
			End Get
		End Property

		''' <summary>
		''' Macrobezeichnung
		''' </summary>
		Public Property Name As String
			Get
				' A null macro is shown with a placeholder name rather than failing the binding.
				Return If(Macro.IsNotNull, Macro.Name, "Makro wurde gelöscht")
			End Get
			Set
				Macro.Name = Value
				Chance = ChanceType.Rename
				RaisePropertyChanged(Function() Name)
			End Set
		End Property

		Public ReadOnly Property Title As String
			Get
				If IsTextMacro Then
					' Inline macros get a label from their Type value, with "MakroText" for any
					' unlisted value; file macros show the file name.
					Select Case _macro.Type
						Case 2 : Return "Thema"
						Case 3 : Return "Ansicht"
						Case 5 : Return "Darstellung"
						Case 8 : Return "Fenster-Set"
						Case Else : Return "MakroText"
					End Select
				Else
					Return String.Format("Datei: {0}", Path.GetFileName(FullFileName))
				End If
			End Get
		End Property
		Private ReadOnly Property Exclusive As Boolean
			Get
				' Exactly one MacroUser entry means private; zero or two or more count as public.
				Return If(Macro.IsNull, False, Macro.MacroUser.Count = 1)
			End Get
		End Property

		''' <summary>
		''' Anzeigedetails für die Sicherheit des Makros
		''' </summary>
		Public ReadOnly Property LockImageSource As String
			Get
				' The private state wins over read-only; otherwise the read-only flag picks
				' between the two public images.
				If Exclusive Then
					Return String.Format("/CynoDor.Management;component/Images/{0}.png", "macro_private")
				Else
					Return If(IsReadonly, String.Format("/CynoDor.Management;component/Images/{0}.png", "macro_public_readonly"), String.Format("/CynoDor.Management;component/Images/{0}.png", "macro_public"))
				End If
			End Get
		End Property

		Public ReadOnly Property LockImageTooltip As String
			Get
				If Exclusive Then
					Return "privat"
				Else
					Return If(IsReadonly, "öffentlich (schreibgeschützt)", "öffentlich")
				End If
			End Get
		End Property

		Public Property GroupItem As GroupTreeViewItem
			Get
				Return _GroupItem
			End Get

			Set
				' Side effects, including the data store update, run only when the value actually
				' changes.
				If _GroupItem.SetIfNotEqual(Value) Then
					RaisePropertyChanged(Function() GroupItem)
					RaisePropertyChanged(Function() GroupName)
					RaisePropertyChanged(Function() GroupFolderName)
					UpdateGroup()
				End If
			End Set
		End Property
		Private _GroupItem As GroupTreeViewItem
		Public Property GroupRootItems As ObservableCollection(Of BaseGroupTreeViewItem)
			Get
				Return _GroupRootItems
			End Get

			Set(ByVal Value As ObservableCollection(Of BaseGroupTreeViewItem))
				_GroupRootItems = Value

				RaisePropertyChanged("GroupRootItems")
			End Set
		End Property
		Private _GroupRootItems As ObservableCollection(Of BaseGroupTreeViewItem)
		Public ReadOnly Property GroupName As String
			Get
				' Empty when no item is selected or the item has no group.
				Return If(GroupItem.IsNull OrElse GroupItem.Group.IsNull, String.Empty, GroupItem.Group.Name)
			End Get
		End Property
		Public ReadOnly Property GroupFolderName As String
			Get
				Return If(GroupItem.IsNull OrElse GroupItem.Group.IsNull, String.Empty, GroupItem.Group.GroupFolderName())
			End Get
		End Property

		''' <summary>
		''' Rewrites the macro's group link in the data store to match GroupItem and keeps
		''' _oldGroupID in step.
		''' </summary>
		Private Sub UpdateGroup()
			If Macro.IsNull Then
				Return
			End If

			Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
				' MultiSQL and MultiEditor macros lose only the previously tracked link; other
				' types lose all their group links before the new one is written.
				If Macro.Type = MacroTypeEnum.MultiSQL OrElse Macro.Type = MacroTypeEnum.MultiEditor Then
					DeleteOldGroupMacro(_oldGroupID, bl)
				Else
					DeleteOldGroupMacros(bl)
				End If

				DeleteOldGroupMacro(_oldGroupID, bl)

				If GroupItem.IsNotNull Then
					bl.UpdateMacroGroupMacro(Macro, GroupItem.Id)
					_oldGroupID = GroupItem.Id
				Else
					' Guid.Empty makes the next DeleteOldGroupMacro call skip the delete.
					_oldGroupID = Guid.Empty
				End If


			End Using
		End Sub
		''' <summary>
		''' Sortiervorgaben des Macros
		''' </summary>
		''' <returns></returns>
		Public Property Sort As SortVM
			Get
				Return _sort
			End Get
			Set
				' While read-only, assignments are silently ignored.
				If IsReadonly Then
					Return
				End If
				Me._sort = Value
				RaisePropertyChanged(Function() Sort)
			End Set
		End Property
		Private _sort As SortVM
		''' <summary>
		''' wird nur zur aktuellen Bearbeitung der Sortierung des Macros benutzt
		''' </summary>
		Public Property SortEdit As String
			Get
				' A missing sort value is shown as an empty string.
				Return CStr(IIf(_sort.Sort.HasValue, _sort.Sort, ""))
			End Get
			Set
				If IsReadonly Then
					Return
				End If

				' Empty input clears the sort; only positive integers are stored, so "0", "-3" or
				' "abc" change nothing.
				If Value.IsEmpty() Then
					_sort.Sort = Nothing
					Macro.Sort = Nothing
				ElseIf Value.IsNumeric() AndAlso (Value.ConvertTo(Of Integer)() > 0) Then
					_sort.Sort = Value.ConvertTo(Of Integer)()
					Macro.Sort = Value.ConvertTo(Of Integer)()
				End If

				' wieder neu laden, da ansonsten Sort-objekt nicht aktuell
				ReloadMacro()
				RaisePropertyChanged(Function() Sort)
				RaisePropertyChanged(Function() SortEdit)
			End Set
		End Property
		Private _oldGroupID As Guid
		Private _isReadonly As Boolean
		Public Property IsReadonly As Boolean
			Get
				Return _isReadonly
			End Get
			Set
				_isReadonly = Value
				RaisePropertyChanged(Function() IsReadonly)
			End Set
		End Property

		' Liste der Gruppen, die gerade zur Verfügung stehen (DropDown)
		Private _groupList As ListCollectionView
		Public Property GroupList As ListCollectionView
			Get
				' Built once on first read; later changes to Groups are not reflected unless
				' GroupList is reassigned.
				If _groupList.IsNull Then
					_groupList = GetGroupList()
				End If
				Return _groupList
			End Get
			Set
				_groupList = Value
				RaisePropertyChanged(Function() GroupList)
			End Set
		End Property

		''' <summary>
		''' Liste der Gruppen, die gerade zur Verfügung stehen (DropDown)
		''' </summary>
		Private _menuList As ListCollectionView
		Public Property MenuList As ListCollectionView
			Get
				' Built once on first read from the distinct group names.
				If _menuList.IsNull Then
					_menuList = GetMenuList()
				End If
				Return _menuList
			End Get
			Set
				_menuList = Value
				RaisePropertyChanged(Function() MenuList)
			End Set
		End Property
		Public Property FilePathId As Guid
			Get
				Return Macro.FilePathId
			End Get
			Set
				Macro.FilePathId = Value
			End Set
		End Property
		''' <summary>
		''' Löschen des alten Gruppeneintrags, falls Makro kopiert wurde
		''' </summary>
		''' <param name="valGroupID"></param>
		''' <param name="context"></param>
		Private Sub DeleteOldGroupMacro(valGroupID As Guid, context As ProjektManagementDataStoreBL)
			' Guid.Empty means there is no previous assignment to remove.
			If Macro.IsNull OrElse valGroupID = Guid.Empty Then
				Return
			End If

			context.DeleteGroupMacro(valGroupID, Macro.MacroID)
		End Sub

		''' <summary>
		''' Löschen aller Gruppeneinträge des Makros
		''' </summary>
		''' <param name="context"></param>
		Private Sub DeleteOldGroupMacros(context As ProjektManagementDataStoreBL)
			If Macro.IsNull Then
				Return
			End If
			context.DeleteGroupMacrosOfMacro(Macro.MacroID)
		End Sub

		''' <summary>
		''' Persists only the changed property by name, then forwards the event; if persisting
		''' throws, the error is shown and the event is not raised.
		''' </summary>
		Protected Overridable Sub MacroPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
			Try
				Using bl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
					bl.UpdateMacro(Macro, e.PropertyName)
				End Using

				RaiseEvent MacroPropertyChanced(sender, e)
			Catch ex As Exception
				Fehler.Message.Show(ex)
			End Try
		End Sub

		''' <summary>
		''' lädt die Makroinhalte neu
		''' </summary>
		Public Sub ReloadMacro()
			Using bl As New MacroBL(ApplicationInfo.GetInfo().ProjektManagementDataStore)
				' Fetches a fresh copy by MacroID and routes it through the Macro setter, which
				' rehooks handlers and recomputes the group and sort.
				Macro = If(Macro.IsNull, Nothing, bl.GetMacro(Macro.MacroID))
			End Using
			' Raised in addition, because the Macro setter does not raise these two.
			RaisePropertyChanged(Function() Text)
			RaisePropertyChanged(Function() Title)
		End Sub


		Private Function GetGroupList() As ListCollectionView
			Dim Value = New ListCollectionView(Groups)

			' Sorting by the three folder levels and then by name keeps items ordered inside the
			' nested group headers added below.
			Value.SortDescriptions.Add(New SortDescription("GroupFolderName1", ListSortDirection.Ascending))
			Value.SortDescriptions.Add(New SortDescription("GroupFolderName2", ListSortDirection.Ascending))
			Value.SortDescriptions.Add(New SortDescription("GroupFolderName3", ListSortDirection.Ascending))
			Value.SortDescriptions.Add(New SortDescription("Name", ListSortDirection.Ascending))

			Value.GroupDescriptions.Add(New PropertyGroupDescription("GroupFolderName1"))
			Value.GroupDescriptions.Add(New PropertyGroupDescription("GroupFolderName2"))
			Value.GroupDescriptions.Add(New PropertyGroupDescription("GroupFolderName3"))

			Return Value
		End Function

		Private Function GetMenuList() As ListCollectionView
			Dim Value = New ListCollectionView((From g As GroupVM In Groups Select g.Name).Distinct().ToList())

			Return Value
		End Function
		''' <summary>
		''' Handler für Meldung einer Macroänderung
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Public Delegate Sub MacroPropertyChancedEventHandler(sender As Object, e As PropertyChangedEventArgs)
	End Class
End Namespace
