' Builds the developer menu tree and the toolbar menu for the host GIS application from developer
' menu rows, and turns a clicked menu id back into a search or file-card event. Each Menu
' constructor calls Init, which fixes the id offset `_baseId` and loads and sorts the menu rows.
' GetMenuList and GetToolStripList then walk those rows recursively by ParentID, adding the offset
' to every row ID. RunMenu subtracts the same offset to find the row again, so an id can only be
' resolved by a Menu with the same offset. The KarteiBL part only declares delegate types, an enum
' and two private structures.
Imports System.Linq
Imports WK = CynoDor.Contracts
Imports CynoDor.Shared.Error
Imports CynoDor.Data
Imports CynoDor.Gis
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Developer
Imports CynoDor.Extensions
Imports CynoDor.Shared
Imports CynoDor.Shared.StrKonStr
Imports CynoDor.Contracts.Data.DbColumn
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Data.ADO
Imports CynoDor.Data.DataTools
Imports CynoDor.Contracts.Developer.Containers
Imports CynoDor.Contracts.Developer.Tables

Namespace Developer

  Partial Public Class KarteiBL
    Implements IKarteiBl

    Protected Delegate Sub RefreshSubSelectionEventHandler()
    Public Delegate Sub ShowMessageEventHandler(msg As String)
    Public Delegate Sub RunMapBasicAutokarteiEventHandler()
    Public Delegate Sub SaveInnerDialogEventHandler(ctrlId As Long)
    Public Delegate Sub SaveOuterDialogEventHandler()
    Public Delegate Sub SetDialogTitleEventHandler(dialogId As Integer, value As String, replace As Boolean)
    Public Delegate Sub SetControlFocusEventEventHandler(ctrlId As Long)
    Public Delegate Sub SetControlReadOnlyEventEventHandler(ctrlId As Long, vReadonly As Boolean)
    Public Delegate Sub SetControlVisibleEventEventHandler(ctrlId As Long, visible As Boolean)
    ''' <summary>
    ''' The handler reports the user's answer by setting yes, which is ByRef so the raising code can
    ''' read it after the call returns.
    ''' </summary>
    Public Delegate Sub YesOrNoDialogEventHandler(msg As String, ByRef yes As Boolean)
    Public Delegate Sub ShowPrimKeyDlgEventHandler(valDlgInfo As GcfDialogInfo, keyVal As String)
    Public Delegate Sub ShowPictureEventHandler(ctrlId As Long, fileName As String)
    Public Delegate Sub ShowSubDialogEventHandler(ctrlId As Long, subBL As KarteiBL)

    Public Enum ShowInMapType As Byte
      CurrentRecord = 0
      AllRecords = 1
    End Enum

    ''' <summary>
    ''' Pairs a multi-editor flag with an array of link infos.
    ''' </summary>
    Private Structure TableLink
      Friend IsMultieditor As Boolean
      Friend Linkinfo() As ILink.LinkInfo
    End Structure

    ''' <summary>
    ''' Holds one key-column change for a table, with both the old and the new key value kept as
    ''' strings.
    ''' </summary>
    Private Structure UpdateKeyColumnsStructure
      Public TabName As String
      Public KeyCol As String
      Public OldKeyValue As String
      Public NewKeyValue As String
    End Structure
  End Class

  Public Class Menu
    Private ReadOnly _gcf As Gcf
    ''' <summary>
    ''' Offset added to each menu row ID to form the ids given to the GIS application; it is set
    ''' only in Init.
    ''' </summary>
    Private _baseId As Integer
    ''' <summary>
    ''' The walks and RunMenu change this view's RowFilter for a while and put the previous filter
    ''' back afterwards.
    ''' </summary>
    Private _devMenuInfo As DataView
    Private ReadOnly _volllizenz As Boolean

    Public Enum MenuStruktur
      [Single]
      Multi
    End Enum

    Public Event ShowSearch(searchId As Integer, vollLizenz As Boolean)
    Public Event ShowKartei(vollLizenz As Boolean)

    ''' <summary>
    ''' DataGis stays Nothing here, so Init skips the group lookup and the offset stays 3000.
    ''' </summary>
    Friend Sub New(gcf As Gcf, volllizenz As Boolean)
      _volllizenz = volllizenz
      _gcf = gcf
      Init(True)
    End Sub

    Friend Sub New(gcf As Gcf, gisApp As IGisApplication, gisData As IGisData, volllizenz As Boolean)
      _gcf = gcf
      _volllizenz = volllizenz
      ApplicationGis = gisApp
      DataGis = gisData
      Init(True)
    End Sub

    ''' <summary>
    ''' Passing checkGruppentable as False skips the group lookup and leaves the offset at 3000.
    ''' </summary>
    Public Sub New(gcf As Gcf, gisApp As IGisApplication, gisData As IGisData, checkGruppentable As Boolean, volllizenz As Boolean)
      _gcf = gcf
      _volllizenz = volllizenz
      ApplicationGis = gisApp
      DataGis = gisData
      Init(checkGruppentable)
    End Sub

    Private Property ApplicationGis As IGisApplication
    Private Property DataGis As IGisData

    Private Sub Init(checkGruppentab As Boolean)
      _baseId = 3000
      If Not DataGis Is Nothing Then
        If checkGruppentab Then
          ' If the Gruppen table gives no table or no rows, the offset stays 3000 and no error is
          ' raised.
          Dim dt = DataGis.Table("Gruppen").GetDataTable(New List(Of String) From {"itemID", "Gruppenname"})
          If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
              Dim dv = dt.DefaultView
              dv.RowFilter = "Gruppenname=" & HQ(ApplicationInfoDev.GetInfo.AppName)
              ' Exactly one group row must match the application name; no match or several matches
              ' raises a WarningException.
              Select Case dv.Count
                Case 1
                  ' For example, itemID 2 gives 3000 + 2 * 100 = 3200.
                  _baseId += (GetRecValueI(dv(0), "itemID") * 100)
                Case 0
                  Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0095, ApplicationInfoDev.GetInfo.AppName))
                Case Else
                  Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0096, ApplicationInfoDev.GetInfo.AppName))
              End Select
            End If
          End If
        End If
      End If
      _devMenuInfo = _gcf.GetDeveloperMenuInfos
      ' Sorting by ID keeps the children of each parent in ID order when the filtered view is
      ' enumerated.
      _devMenuInfo.Sort = "ID"
    End Sub

    ''' <summary>
    ''' GetMenuList sets these on each call and the recursive GetMenuItems reads them, so
    ''' GetMenuItems depends on GetMenuList having run first.
    ''' </summary>
    Private _struct As MenuStruktur
    Private _rootMenu As List(Of IGisApplication.MenuItem) = Nothing
    ''' <summary>
    ''' Returns Nothing when there are no menu rows. Single gives one application root item, with Id
    ''' equal to `_baseId`, that holds the whole tree. Multi moves every nested rootmenu row out of
    ''' the tree into the top-level list, next to the application root.
    ''' </summary>
    Public Function GetMenuList(struktur As MenuStruktur) As List(Of IGisApplication.MenuItem)
      Dim retList As List(Of IGisApplication.MenuItem) = Nothing
      _struct = struktur

      If _struct = MenuStruktur.Multi Then _rootMenu = New List(Of IGisApplication.MenuItem)
      If Not _devMenuInfo Is Nothing Then
        If _devMenuInfo.Count > 0 Then
          retList = New List(Of IGisApplication.MenuItem)
          Dim mi As New IGisApplication.MenuItem With {.Id = _baseId, .Name = _gcf.AppName, .ToolTip = (_gcf.AppName & " - " & CynoDor.Resources.Resources.DLG_0402), .Typ = IGisApplication.MenuItemTyp.Rootmenu}
          mi.SubItems = GetMenuItems(0, _devMenuInfo)
          If _struct = MenuStruktur.Multi Then
            ' GetMenuItems has already added any lifted root menus by this point, so the
            ' application root ends up last in the list.
            _rootMenu.Add(mi)
            retList = _rootMenu
          Else
            retList.Add(mi)
          End If
        End If
      End If
      Return retList
    End Function

    ''' <summary>
    ''' Returns Nothing when parentID has no child rows, and puts the caller's RowFilter back before
    ''' returning.
    ''' </summary>
    Private Function GetMenuItems(parentID As Integer, dv As DataView) As List(Of IGisApplication.MenuItem)
      Dim retList As List(Of IGisApplication.MenuItem) = Nothing

      Dim filter = dv.RowFilter
      dv.RowFilter = "ParentID=" & parentID
      If dv.Count > 0 Then
        retList = New List(Of IGisApplication.MenuItem)
        For Each drv As DataRowView In dv
          Dim menuInfo As New GcfDeveloperMenuInfo(drv.Row)
          ' With offset 3200, a row with ID 5 becomes menu id 3205.
          Dim mi As New IGisApplication.MenuItem With {.Id = menuInfo.ID + _baseId, .Name = menuInfo.Name, .ToolTip = menuInfo.ToolTip, .IconId = menuInfo.IconID, .IconDll = menuInfo.IconDLL}
          ' A Typ string that matches no case leaves mi.Typ at its default value.
          Select Case menuInfo.Typ.ToLower
            Case "rootmenu"
              mi.Typ = IGisApplication.MenuItemTyp.Rootmenu
            Case "search"
              mi.Typ = IGisApplication.MenuItemTyp.Search
            Case "filecard"
              mi.Typ = IGisApplication.MenuItemTyp.FileCard
            Case "seperator"
              mi.Typ = IGisApplication.MenuItemTyp.Seperator
            Case "staticlabel"
              mi.Typ = IGisApplication.MenuItemTyp.StaticLabel
              ' A static label gets the fixed entries from GetStaticLabelItems instead of child
              ' rows from the table.
              mi.SubItems = GetStaticLabelItems()
            Case "makro"
              mi.Typ = IGisApplication.MenuItemTyp.Makro
          End Select
          ' Recurses with the row's own ID (the menu id minus the offset) as the parent, which
          ' builds the nested submenus.
          If Not mi.Typ = IGisApplication.MenuItemTyp.StaticLabel Then mi.SubItems = GetMenuItems(mi.Id - _baseId, dv)
          ' In Multi mode a rootmenu row found at any depth goes to the top-level list instead of
          ' its parent's list; retList can therefore end up empty but not Nothing.
          If _struct = MenuStruktur.Multi AndAlso mi.Typ = IGisApplication.MenuItemTyp.Rootmenu Then
            _rootMenu.Add(mi)
          Else
            retList.Add(mi)
          End If
        Next
      End If
      dv.RowFilter = filter
      Return retList
    End Function

    ''' <summary>
    ''' Returns four entries with no Id: text templates (TextVorlagen), data (Daten), a separator
    ''' and a print job.
    ''' </summary>
    Private Function GetStaticLabelItems() As List(Of IGisApplication.MenuItem)
      Dim retList As New List(Of IGisApplication.MenuItem)
      Dim mi As New IGisApplication.MenuItem With {.Name = CynoDor.Resources.Resources.DLG_0403, .ToolTip = CynoDor.Resources.Resources.DLG_0404, .Typ = IGisApplication.MenuItemTyp.TextVorlagen}
      retList.Add(mi)
      mi = New IGisApplication.MenuItem With {.Name = CynoDor.Resources.Resources.DLG_0405, .ToolTip = CynoDor.Resources.Resources.DLG_0406, .Typ = IGisApplication.MenuItemTyp.Daten}
      retList.Add(mi)
      mi = New IGisApplication.MenuItem With {.Typ = IGisApplication.MenuItemTyp.Seperator}
      retList.Add(mi)
      mi = New IGisApplication.MenuItem With {.Name = CynoDor.Resources.Resources.IC_CTL_0081, .ToolTip = CynoDor.Resources.Resources.DLG_0407, .Typ = IGisApplication.MenuItemTyp.Printjob}
      retList.Add(mi)
      Return retList
    End Function

    Public Sub RunMenu(menuId As Integer)

      Dim oldFilter = _devMenuInfo.RowFilter
      ' Reverses the offset: with offset 3200, menu id 3205 looks up row ID 5.
      Dim filter = "ID=" & CStr(menuId - _baseId)
      _devMenuInfo.RowFilter = filter
      Try
        ' Any count other than exactly one matching row raises a WarningException. A found row
        ' whose type is neither search nor filecard raises no event.
        If _devMenuInfo.Count = 1 Then
          Dim menuInfo As New GcfDeveloperMenuInfo(_devMenuInfo(0).Row)
          Select Case menuInfo.Typ.ToLower
            Case "search"
              ' TypID of the row is passed as the search id.
              RaiseEvent ShowSearch(menuInfo.TypID, _volllizenz)
            Case "filecard"
              RaiseEvent ShowKartei(_volllizenz)
          End Select
        Else
          Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0097, menuId))
        End If
      Finally
        ' Runs on success and on throw, so the shared view's filter is never left on a single ID.
        _devMenuInfo.RowFilter = oldFilter
      End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when there are no menu rows. Otherwise it returns one toolbar entry with a
    ''' fixed name that holds the flattened items.
    ''' </summary>
    Public Function GetToolStripList() As List(Of IGisApplication.ToolStripMenu)
      Dim retList As List(Of IGisApplication.ToolStripMenu) = Nothing
      If Not _devMenuInfo Is Nothing Then
        If _devMenuInfo.Count > 0 Then
          retList = New List(Of IGisApplication.ToolStripMenu)
          Dim tsm As New IGisApplication.ToolStripMenu With {.Name = "ALKIS"}
          tsm.Items = GetToolStripMenuItems(0, _devMenuInfo)
          retList.Add(tsm)
        End If
      End If
      Return retList
    End Function

    ''' <summary>
    ''' Flattens the tree: a row that has children is replaced by its descendants, so only leaf rows
    ''' are added. Static label rows and everything under them are left out.
    ''' </summary>
    Private Function GetToolStripMenuItems(parentId As Integer, dv As DataView) As List(Of IGisApplication.ToolStripMenuItem)
      Dim retList As List(Of IGisApplication.ToolStripMenuItem) = Nothing
      Dim filter = dv.RowFilter
      Try
        Dim preStr = "ParentID="
        dv.RowFilter = preStr & parentId
        If dv.Count > 0 Then
          retList = New List(Of IGisApplication.ToolStripMenuItem)
          For Each drv As DataRowView In dv
            Dim mi As New IGisApplication.ToolStripMenuItem
            mi.Id = CInt(drv("ID")) + _baseId
            If Not IsDBNull(drv("Name")) Then mi.Name = CStr(drv("Name"))
            If Not IsDBNull(drv("ToolTip")) Then
              mi.ToolTip = CStr(drv("ToolTip"))
            Else
              ' A missing tooltip falls back to the name, which may itself be Nothing when Name is
              ' DBNull.
              mi.ToolTip = mi.Name
            End If
            If Not IsDBNull(drv("IconID")) Then mi.IconId = CInt(drv("IconID"))
            If Not IsDBNull(drv("IconDLL")) Then mi.IconDll = CStr(drv("IconDLL"))
            ' This default stays when Typ is DBNull or matches no case.
            mi.Typ = IGisApplication.MenuItemTyp.ToolStripMenuItem

            If Not IsDBNull(drv("Typ")) Then
              Select Case CStr(drv("Typ")).ToLower
                Case "rootmenu"
                  mi.Typ = IGisApplication.MenuItemTyp.Rootmenu
                Case "search"
                  mi.Typ = IGisApplication.MenuItemTyp.Search
                Case "filecard"
                  mi.Typ = IGisApplication.MenuItemTyp.FileCard
                Case "seperator"
                  mi.Typ = IGisApplication.MenuItemTyp.Seperator
                Case "staticlabel"
                  mi.Typ = IGisApplication.MenuItemTyp.StaticLabel
                Case "makro"
                  mi.Typ = IGisApplication.MenuItemTyp.Makro
              End Select
            End If
            If Not mi.Typ = IGisApplication.MenuItemTyp.StaticLabel Then
              Dim subItems = GetToolStripMenuItems(mi.Id - _baseId, dv)
              If Not subItems Is Nothing AndAlso subItems.Count > 0 Then
                retList.AddRange(subItems)
              Else
                retList.Add(mi)
              End If
            End If
          Next
        End If
        Return retList
      Finally
        ' The Finally block also puts back the caller's filter when a conversion such as CInt on a
        ' DBNull ID throws.
        dv.RowFilter = filter
      End Try
    End Function
  End Class

End Namespace
