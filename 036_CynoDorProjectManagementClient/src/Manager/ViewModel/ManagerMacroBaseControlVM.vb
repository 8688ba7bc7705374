Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData

Namespace Manager.ViewModel
  ''' <summary>
  ''' Macro list of the manager: the macros of one MacroType in the current context (admin, user,
  ''' group, folder), the selected macro, and add, overwrite, delete and copy. The editors of each
  ''' macro type derive from it; with no type (None) every macro is listed.
  ''' </summary>
  Public Class ManagerMacroBaseControlVM
    Inherits BaseManagerControlVM

    Public Event NewMacroInserted(newMacro As MacroVM)

#Region "Overridable properties"
    Protected Overridable Property MacroType As MacroTypeEnum = MacroTypeEnum.None
    ''' <summary>
    ''' A new macro is linked with the first group of the context when this is set.
    ''' </summary>
    Protected Overridable Property DefaultAddMacroWithGroup As Boolean = True
    Public Overridable Property DetailsControl As ContentControl
    Public Overridable Property ColumnGroupFolderVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnGroupVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnMenuVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnButtonPadVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnButtonPadIconVisible As Visibility = Visibility.Visible
    Public Overridable Property ColumnSortVisible As Visibility = Visibility.Visible
    Public Overrides Property CanAdd As Boolean = True
    Public Overrides Property CanDelete As Boolean = True
    Public Overrides Property CanCopy As Boolean = True
#End Region

#Region "Properties"
    ''' <summary>
    ''' Control that shows this view model; dialogs opened from here take its window as owner.
    ''' </summary>
    Public Property Owner As FrameworkElement

    Public ReadOnly Property DetailsControlIsReadOnly As Boolean
      Get
        Return IsReadonlyControl OrElse SelectedMacro Is Nothing OrElse SelectedMacro.IsReadonly
      End Get
    End Property

    Private _macros As ObservableCollection(Of MacroVM)
    Public Property Macros As ObservableCollection(Of MacroVM)
      Get
        Return _macros
      End Get
      Set(value As ObservableCollection(Of MacroVM))
        _macros = value
        Count = If(value Is Nothing, 0, value.Count)
        RaisePropertyChanged("Macros")
        RaisePropertyChanged("View")
      End Set
    End Property

    ''' <summary>
    ''' The macro list as the grid shows it (sortable view over Macros).
    ''' </summary>
    Public ReadOnly Property View As System.Windows.Data.ListCollectionView
      Get
        Return If(Macros Is Nothing, Nothing, New System.Windows.Data.ListCollectionView(Macros))
      End Get
    End Property

    Public ReadOnly Property EnableEdit As Boolean
      Get
        Return Not IsReadonlyControl
      End Get
    End Property

    Private _selectedMacro As MacroVM
    Public Property SelectedMacro As MacroVM
      Get
        Return _selectedMacro
      End Get
      Set(value As MacroVM)
        _selectedMacro = value
        SelectedMacroChanged(value)
        RaisePropertyChanged("SelectedMacro")
        RaisePropertyChanged("DetailsControlIsReadOnly")
        RaisePropertyChanged("HeaderTooltip")
      End Set
    End Property

    ''' <summary>
    ''' Several selected rows (delete); Nothing when one row or none is selected.
    ''' </summary>
    Public Property SelectedMacros As List(Of MacroVM)

    ''' <summary>
    ''' Row above the selection, selected after a delete.
    ''' </summary>
    Public Property PreviousSelectedMacro As MacroVM

    Public Property IsMacroDeleted As Boolean

    Public ReadOnly Property HeaderTooltip As String
      Get
        If SelectedMacro Is Nothing Then Return Nothing
        Return SelectedMacro.FullFileName
      End Get
    End Property
#End Region

#Region "Overridable methods"
    Protected Overridable Sub SelectedMacroChanged(macroVM As MacroVM)
    End Sub

    ''' <summary>
    ''' Text the overwrite command writes into the selected macro (the editors' current content).
    ''' </summary>
    Protected Overridable Function GetContent() As String
      Return Nothing
    End Function
#End Region

#Region "Load"
    Public Overrides Sub Refresh()
      IsLoading = True
      Try
        Macros = New ObservableCollection(Of MacroVM)(LoadMacros())
      Finally
        IsLoading = False
      End Try
    End Sub

    Public Overrides Sub RefreshAsync()
      Dim worker As New BackgroundWorker
      AddHandler worker.DoWork, Sub(s, e) e.Result = LoadMacros()
      AddHandler worker.RunWorkerCompleted, Sub(s, e)
                                              IsLoading = False
                                              If e.Error IsNot Nothing Then
                                                Fehler.Message.Show(e.Error)
                                              Else
                                                Macros = New ObservableCollection(Of MacroVM)(CType(e.Result, List(Of MacroVM)))
                                              End If
                                            End Sub
      IsLoading = True
      worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Macros of MacroType (all types for None) as the context shows them: admin and folder all,
    ''' a group those linked with it, a user his own and those of his groups.
    ''' </summary>
    Protected Overridable Function LoadMacros() As List(Of MacroVM)
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        Dim list As IEnumerable(Of Macro)
        Select Case ContextType
          Case ContextType.User
            If User Is Nothing Then Return New List(Of MacroVM)
            list = bl.GetUserMacros(User.UserID, If(Groups, New List(Of Group)))
          Case ContextType.Group
            If Groups Is Nothing OrElse Groups.Count = 0 Then Return New List(Of MacroVM)
            list = bl.GetGroupsMacros(Groups)
          Case Else
            list = bl.GetMacros()
        End Select
        Return FilterByType(list).OrderBy(Function(m) m.Name).Select(Function(m) CreateMacroVM(m)).ToList()
      End Using
    End Function

    Protected Function FilterByType(list As IEnumerable(Of Macro)) As IEnumerable(Of Macro)
      If MacroType = MacroTypeEnum.None Then Return list
      Return list.Where(Function(m) m.MacroType = MacroType)
    End Function

    Protected Function CreateMacroVM(macro As Macro) As MacroVM
      Return New MacroVM() With {.ContextType = ContextType, .Macro = macro, .IsReadonly = IsReadonlyControl}
    End Function
#End Region

#Region "Add, overwrite, delete, copy"
    ''' <summary>
    ''' New macro of MacroType named by the type's new-name, with the user of a user context and,
    ''' if DefaultAddMacroWithGroup, the first group of the context.
    ''' </summary>
    Protected Overrides Sub AddItem()
      AddMacro(GetName(), GetContent())
    End Sub

    ''' <summary>
    ''' The type's new-macro name, numbered when the list holds it already ("Neues Makro (2)").
    ''' </summary>
    Protected Function GetName() As String
      Dim baseName = MacroType.GetNewString
      Dim names = If(Macros Is Nothing, New List(Of String), Macros.Select(Function(m) m.Name).ToList())
      Dim name = baseName
      Dim i = 2
      While names.Contains(name)
        name = $"{baseName} ({i})"
        i += 1
      End While
      Return name
    End Function

    ''' <summary>
    ''' New macro of MacroType with the user of a user context and the given group (else, with
    ''' DefaultAddMacroWithGroup, the first group of the context); it is selected and NewMacroInserted
    ''' is raised. An empty name takes GetName.
    ''' </summary>
    Protected Sub AddMacro(name As String, text As String, Optional group As Group = Nothing)
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        Dim grp As Group = If(group, If(DefaultAddMacroWithGroup AndAlso Groups IsNot Nothing, Groups.FirstOrDefault(), Nothing))
        Dim usr As User = If(ContextType = ContextType.User, User, Nothing)
        Dim newMacro = bl.CreateMacro(If(String.IsNullOrEmpty(name), GetName(), name), text, usr, grp)
        newMacro.MacroType = MacroType
        bl.AddToMacro(newMacro)
        bl.SaveChanges()
        InsertMacro(bl.GetMacro(newMacro.MacroID))
      End Using
    End Sub

    Protected Overrides Sub OverwriteItem()
      If SelectedMacro Is Nothing Then Return
      SelectedMacro.Text = GetContent()
      RaisePropertyChanged("SelectedMacro")
    End Sub

    ''' <summary>
    ''' Deletes the selected macros (or the selected one) and selects the row above.
    ''' </summary>
    Protected Overrides Sub DeleteCurrentItem()
      Dim toDelete = If(SelectedMacros, If(SelectedMacro Is Nothing, New List(Of MacroVM), New List(Of MacroVM) From {SelectedMacro}))
      If toDelete.Count = 0 Then Return
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        For Each macroVM In toDelete
          bl.DeleteMacro(macroVM.Macro.MacroID, False)
        Next
        bl.SaveChanges()
      End Using
      For Each macroVM In toDelete
        Macros.Remove(macroVM)
      Next
      Count = Macros.Count
      IsMacroDeleted = True
      SelectedMacro = If(PreviousSelectedMacro IsNot Nothing AndAlso Macros.Contains(PreviousSelectedMacro), PreviousSelectedMacro, Macros.FirstOrDefault())
      IsMacroDeleted = False
    End Sub

    ''' <summary>
    ''' Copy of the selected macro (text, type, file, user and group links) named "&lt;name&gt; - Kopie".
    ''' </summary>
    Protected Overrides Sub Copy()
      If SelectedMacro Is Nothing OrElse SelectedMacro.Macro Is Nothing Then Return
      Dim source = SelectedMacro.Macro
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        Dim orig = bl.GetMacro(source.MacroID)
        Dim grp = orig.GroupMacro.Select(Function(gm) gm.Group).FirstOrDefault()
        Dim newMacro = bl.CreateMacro(orig.Name & " - Kopie", orig.Text, grp)
        newMacro.MacroType = orig.MacroType
        newMacro.FilePath = orig.FilePath
        For Each mu In orig.MacroUser
          Dim copyUser = MacroUser.CreateMacroUser(Guid.NewGuid)
          copyUser.User = mu.User
          newMacro.MacroUser.Add(copyUser)
        Next
        For Each mug In orig.MacroUserGroup
          Dim copyGroup = MacroUserGroup.CreateMacroUserGroup(Guid.NewGuid)
          copyGroup.UserGroup = mug.UserGroup
          newMacro.MacroUserGroup.Add(copyGroup)
        Next
        bl.AddToMacro(newMacro)
        bl.SaveChanges()
        InsertMacro(bl.GetMacro(newMacro.MacroID))
      End Using
    End Sub

    Private Sub InsertMacro(macro As Macro)
      If Macros Is Nothing Then Macros = New ObservableCollection(Of MacroVM)
      Dim vm = CreateMacroVM(macro)
      Macros.Add(vm)
      Count = Macros.Count
      SelectedMacro = vm
      RaiseEvent NewMacroInserted(vm)
    End Sub
#End Region

  End Class
End Namespace
