' Builds WinForms menus and toolbars from contract descriptions of menu items and toolbar items,
' loading each icon from a resource assembly that sits next to the application. The constructors
' merge top-level menus into an existing MenuStrip: a menu whose name matches an existing item's
' text only gets its sub-items attached, and any other menu is added as a new entry. Items and
' sub-items are built depth-first by CreateNewMenuItem and AttachRecursive. Only the four-argument
' constructor also builds the ToolStrip list. Every leaf item and every toolbar button raises
' MenuItem_Clicked with the Id stored in its Tag.
Imports System.Drawing
Imports System.IO
Imports System.Resources
Imports System.Reflection
Imports System.Windows.Forms
Imports Contract = CynoDor.Contracts.Gis.IGisApplication

Namespace Developer
    Public Class MenuCreator

        ''' <summary>
        ''' Holds the resource manager of the icon assembly loaded most recently.
        ''' CreateResourceManager replaces it only when an icon id is non-zero and the assembly file
        ''' exists, and GetItemImage reads it right afterwards.
        ''' </summary>
        Private _ResourceManager As ResourceManager
        Private ReadOnly _MenuBar As MenuStrip
        Private ReadOnly _ToolStripList As List(Of ToolStrip)
        ''' <summary>
        ''' Collects every ToolStripMenuItem that GetMenuItem creates, separators excluded, so
        ''' callers can change the generated items later.
        ''' </summary>
        Private ReadOnly _ToolStripMenuItemList As New List(Of ToolStripMenuItem)

        Public ReadOnly Property Toolstrips As List(Of ToolStrip)
            Get
                Return _ToolStripList
            End Get
        End Property

        Public ReadOnly Property ToolStripMenuItem As List(Of ToolStripMenuItem) 'Zum Manipulieren der Buttons
            Get
                Return _ToolStripMenuItemList
            End Get
        End Property

        Private ReadOnly _DevMenuList As List(Of Contract.MenuItem)
        Private ReadOnly _DevToolList As List(Of Contract.ToolStripMenu)
        ''' <summary>
        ''' Position at which new top-level menus are inserted into the menu bar; -1 means they are
        ''' appended at the end.
        ''' </summary>
        Private ReadOnly _MenuItemIndex As Integer

        Sub New(ByRef mainMenu As MenuStrip, devMenuList As List(Of Contract.MenuItem), devToolList As List(Of Contract.ToolStripMenu), menuItemIndex As Integer)
            _ToolStripList = New List(Of ToolStrip)
            _MenuItemIndex = menuItemIndex

            _MenuBar = mainMenu

            _DevMenuList = devMenuList
            _DevToolList = devToolList

            ' Menus are built before toolbars, and only this constructor creates _ToolStripList.
            CreateMenuStrip(_MenuBar, _DevMenuList)
            CreateToolStrips(_DevToolList)
        End Sub

        Sub New(ByRef mainMenu As MenuStrip, devMenuList As List(Of Contract.MenuItem))
            _MenuItemIndex = -1
            _MenuBar = mainMenu
            _DevMenuList = devMenuList
            CreateMenuStrip(_MenuBar, _DevMenuList)
        End Sub

        Sub New(ByRef mainMenu As MenuStrip, devMenuList As List(Of Contract.MenuItem), menuItemIndex As Integer)
            _MenuItemIndex = menuItemIndex
            _MenuBar = mainMenu
            _DevMenuList = devMenuList
            CreateMenuStrip(_MenuBar, _DevMenuList)
        End Sub

        ''' <summary>
        ''' The lookup keeps the last existing item whose Text equals the contract name. A match is
        ''' cast to ToolStripMenuItem so that sub-items can be appended to it.
        ''' </summary>
        Private Sub CreateMenuStrip(mainMenu As MenuStrip, devMenuList As List(Of Contract.MenuItem))
            For Each mileniumMainMenu As Contract.MenuItem In devMenuList
                Dim mainMenuName As String = mileniumMainMenu.Name

                Dim item As ToolStripItem = Nothing
                For Each x As ToolStripItem In mainMenu.Items
                    If x.Text = mainMenuName Then
                        item = x
                    End If
                Next
                If Not item Is Nothing Then
                    AttachRecursive(DirectCast(item, ToolStripMenuItem), mileniumMainMenu)
                Else
                    CreateNewMenuItem(mainMenu, mileniumMainMenu)
                End If


            Next
        End Sub

        Private Sub CreateToolStrips(devToolList As List(Of Contract.ToolStripMenu))
            For Each toolStrip In devToolList

                ' Toolbars without items are skipped and never reach the list.
                If toolStrip.Items.Count > 0 Then
                    Dim newToolStrip As New ToolStrip
                    newToolStrip.Name = toolStrip.Name

                    For Each toolStripItem In toolStrip.Items
                        newToolStrip.Items.Add(CreateNewToolStripButton(toolStripItem))
                    Next
                    _ToolStripList.Add(newToolStrip)
                End If

            Next
        End Sub

        Private Sub AttachRecursive(mainMenuItem As ToolStripMenuItem, devMenuListItem As Contract.MenuItem)


            ' A null or empty SubItems list ends the recursion.
            If devMenuListItem.SubItems IsNot Nothing AndAlso devMenuListItem.SubItems.Count > 0 Then
                For Each x As Contract.MenuItem In devMenuListItem.SubItems
                    CreateNewMenuItem(mainMenuItem, x)
                Next
            End If


        End Sub

        Private Sub CreateNewMenuItem(ByRef mainMenu As MenuStrip, devMenuListItem As Contract.MenuItem)
            Dim menuItem = GetMenuItem(devMenuListItem)
            ' Every new top-level menu goes to the same index. With index 2 and menus A then B, A
            ' is placed at 2 and then pushed to 3 when B is inserted, so B ends up before A.
            If _MenuItemIndex > -1 Then
                mainMenu.Items.Insert(_MenuItemIndex, menuItem)
            Else
                mainMenu.Items.Add(menuItem)
            End If
            AttachRecursive(menuItem, devMenuListItem)
        End Sub

        Private Sub CreateNewMenuItem(mainMenuItem As ToolStripMenuItem, devMenuListItem As Contract.MenuItem)
            ' Items of type Linie become a plain separator. They have no Name, Tag or handler, and
            ' they are not added to _ToolStripMenuItemList.
            If (devMenuListItem.Typ = Contract.MenuItemTyp.Linie) Then
                mainMenuItem.DropDownItems.Add(New ToolStripSeparator())
            Else

                Dim menuItem = GetMenuItem(devMenuListItem)

                mainMenuItem.DropDownItems.Add(menuItem)
                AttachRecursive(menuItem, devMenuListItem)
            End If
        End Sub

        Private Function GetMenuItem(devMenuListItem As Contract.MenuItem) As ToolStripMenuItem
            Dim menuItem As New ToolStripMenuItem
            menuItem.Text = GetTextWithHotKey(devMenuListItem)
            menuItem.ToolTipText = devMenuListItem.ToolTip
            menuItem.Name = devMenuListItem.Name
            menuItem.Tag = devMenuListItem.Id
            ' The resource manager is switched to this item's icon assembly before the image
            ' lookup, because GetItemImage reads the shared field.
            CreateResourceManager(devMenuListItem.IconDll, devMenuListItem.IconId)
            menuItem.Image = GetItemImage(devMenuListItem.IconId)
            ' Only items that are not of type Hauptmenu and have a null SubItems list get a click
            ' handler. Parent menus only open their drop-downs.
            If devMenuListItem.Typ <> Contract.MenuItemTyp.Hauptmenu AndAlso
               devMenuListItem.SubItems Is Nothing Then
                AddHandler menuItem.Click, AddressOf MenuItem_Click
            End If
            _ToolStripMenuItemList.Add(menuItem)
            Return menuItem
        End Function

        ''' <summary>
        ''' The icon id is turned into a resource key as a string. An Icon resource is converted to
        ''' a Bitmap, an Image resource is returned as it is, and anything else gives no image.
        ''' </summary>
        Private Function GetItemImage(imgID As Integer) As Image
            If _ResourceManager IsNot Nothing Then
                Dim result As Object = _ResourceManager.GetObject(imgID.ToString())
                If TypeOf (result) Is Icon Then
                    Return DirectCast(result, Icon).ToBitmap()
                End If
                If TypeOf (result) Is Image Then
                    Return DirectCast(result, Image)
                End If

            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Puts "&amp;" in front of the first occurrence of HotKey in Name, which marks that
        ''' character as the mnemonic. For example, Name "Datei" with HotKey "a" gives IndexOf 1, so
        ''' the text becomes "D&amp;atei".
        ''' </summary>
        Private Function GetTextWithHotKey(devMenuListItem As Contract.MenuItem) As String
            If Not devMenuListItem.HotKey = Nothing AndAlso Not devMenuListItem.HotKey = "" Then
                Dim enMenu As String = devMenuListItem.Name.Insert(devMenuListItem.Name.IndexOf(devMenuListItem.HotKey), "&")
                Return enMenu
            Else
                Return devMenuListItem.Name
            End If
        End Function

        Private Function CreateNewToolStripButton(toolStripItem As Contract.ToolStripMenuItem) As ToolStripItem
            ' Toolbar buttons get an image, a tooltip and the Id in Tag, but no text.
            If Not (toolStripItem.Typ = Contract.MenuItemTyp.Linie) Then

                Dim newToolStripButton As New ToolStripButton
                CreateResourceManager(toolStripItem.IconDll, toolStripItem.IconId)
                newToolStripButton.Image = GetItemImage(toolStripItem.IconId)
                newToolStripButton.Tag = toolStripItem.Id
                newToolStripButton.ToolTipText = toolStripItem.ToolTip
                AddHandler newToolStripButton.Click, AddressOf ToolbarItem_Click
                Return newToolStripButton
            Else
                Return New ToolStripSeparator
            End If
        End Function


        Private Sub CreateResourceManager(assemblyName As String, iconID As Integer)

            ' An icon id of 0 leaves the current resource manager unchanged.
            If Not iconID = Nothing AndAlso Not iconID = Nothing Then
                ' The assembly name is resolved relative to the application's directory.
                Dim path As String = IO.Path.Combine(My.Application.Info.DirectoryPath, assemblyName)
                Dim assembly As Assembly = CType(CreateInstance(path), Assembly)
                If assembly IsNot Nothing Then
                    ' The first manifest resource name with its last dot-suffix removed is used as
                    ' the base name. For example, "Icons.Resources.resources" becomes
                    ' "Icons.Resources".
                    Dim location = assembly.GetManifestResourceNames()(0)
                    location = location.Remove(location.LastIndexOf("."))
                    Dim newResourceManager As New ResourceManager(location, assembly)
                    _ResourceManager = newResourceManager
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the loaded Assembly, or Nothing when no file exists at the path.
        ''' </summary>
        Public Shared Function CreateInstance(assemblyPath As String) As Object
            Dim fiAssembly As New FileInfo(assemblyPath)
            If fiAssembly.Exists Then
                Dim assembly As Assembly = Reflection.Assembly.LoadFrom(assemblyPath)
                Return assembly
            End If
            Return Nothing
        End Function

        Private Sub MenuItem_Click(sender As Object, e As EventArgs)
            Dim menuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            ' The Tag set in GetMenuItem holds the contract Id, and that Id is passed on to the
            ' event handlers.
            RaiseEvent MenuItem_Clicked(CInt(menuItem.Tag))
        End Sub

        Private Sub ToolbarItem_Click(sender As Object, e As EventArgs)
            Dim toolstripItem As ToolStripButton = DirectCast(sender, ToolStripButton)
            RaiseEvent MenuItem_Clicked(CInt(toolstripItem.Tag))
        End Sub

        ''' <summary>
        ''' Menu items and toolbar buttons both report clicks through this single event, identified
        ''' only by their Id.
        ''' </summary>
        Public Event MenuItem_Clicked(id As Integer)

    End Class
End Namespace
