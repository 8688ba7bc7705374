' Holds a group's override settings as XML and lets the user add, edit and save per-user Setting
' entries. The constructor copies the given element and fills each child's UserName from the users
' the data store returns for the group. AddElement and EditElement open a settings dialog, build a
' new Setting element from its values, and then add it or swap it in for the selected one.
' SaveElement writes the whole XML text back to the store. The user list properties query the
' store again on every read, so GroupVM must be set before any of them is used.
Option Strict On

Imports System.Windows
Imports System.Xml.Linq
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared.Error
Imports Message = CynoDor.Project.Management.Client.Fehler.Message


Namespace GroupManagement.ViewModel
    Public Class OverridesGroupElementXml
        Inherits XElement
        ''' <summary>
        ''' GroupVM is assigned before PrepareViewXml because the UserName lookups read GroupID
        ''' through it. Any failure is only shown to the user, so the object can still be built with
        ''' some UserName attributes not yet set.
        ''' </summary>
        Public Sub New(xElement As XElement, groupVM As GroupTreeViewItem)
            MyBase.New(xElement)

            Try
                Me.GroupVM = groupVM
                PrepareViewXml()

            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Counts the matches before taking First, so an unknown ID returns Nothing instead of
        ''' throwing. Each reference to Userlist queries the store, so this makes two round trips
        ''' when the user exists.
        ''' </summary>
        Private Function GetUser(userID As Guid) As User
            'hier muss aber verglichen werden, ober der user in der liste auch berechtigt ist
            Dim num As Integer = _
                Aggregate u In Userlist
                Where u.UserID = userID
                 Into Count()
            If num > 0 Then
                Dim selUser = Userlist.Where(Function(u) u.UserID = userID).First
                Return selUser
            Else
                Return Nothing
            End If

        End Function

        Private Property GroupVM As GroupTreeViewItem
        Private ReadOnly Property GroupID As Guid
            Get
                Return GroupVM.Group.GroupID
            End Get
        End Property
        Public Property User As User
            Get
                Return _user
            End Get
            Set(value As User)
                _user = value
            End Set
        End Property
        Dim _user As User
        ''' <summary>
        ''' Fetches the group's users from the store on every Get and overwrites _userList, which is
        ''' never read as a cache. Each access opens and disposes its own business-layer instance.
        ''' </summary>
        Public ReadOnly Property Userlist As IEnumerable(Of ManagementData.User)
            Get
                Using pmdBL As [Shared].ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    _userList = pmdBL.GroupAllUsers(GroupID)
                End Using

                Return _userList
            End Get

        End Property

        Private _userList As IEnumerable(Of ManagementData.User)

        ''' <summary>
        ''' Same pattern as Userlist, but it asks the store for users that are not in the group's
        ''' user list.
        ''' </summary>
        Public ReadOnly Property FUserlist As IEnumerable(Of ManagementData.User)
            Get
                Using pmdBL As [Shared].ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    _fUserList = pmdBL.GetUserExcludeGroupusers(GroupID)
                End Using

                Return _fUserList
            End Get

        End Property
        Dim _fUserList As IEnumerable(Of ManagementData.User)

        Private Sub PrepareViewXml()
            ' Only direct children are visited, and each one triggers a separate Userlist query.
            For Each element As XElement In Elements
                SetUserName(element)
            Next
        End Sub
        Private Sub SetUserName(ByRef element As XElement)
            ' Each child must carry a valid UserID Guid. A missing or malformed value throws,
            ' which ends the loop and reaches the constructor's handler.
            Dim userID As Guid = New Guid(element.@UserID)
            Dim userName As String = ""

            Dim n = (From u In Userlist.Where(Function(u) u.UserID = userID)).ToList

            ' If the user is not found, UserName stays empty rather than the lookup failing.
            If n.Count > 0 Then userName = n.First.Name

            element.@UserName = userName

        End Sub
        ''' <summary>
        ''' Mirrors SetUserName but resolves against FUserlist, because AddElement picks its user
        ''' from that list.
        ''' </summary>
        Private Sub SetfUserName(ByRef element As XElement)
            Dim userID As Guid = New Guid(element.@UserID)
            Dim userName As String = ""

            Dim n = (From u In FUserlist.Where(Function(u) u.UserID = userID)).ToList

            If n.Count > 0 Then userName = n.First.Name

            element.@UserName = userName

        End Sub

        Public Sub SaveElement()

            Using pmdBL As [Shared].ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                ' Serializes the whole element with ToString, so the computed UserName attributes
                ' are stored as well.
                pmdBL.SaveGroupOverridesSettings(GroupID, Me.ToString())
                pmdBL.SaveChanges()

            End Using

        End Sub

        Public Sub AddElement()
            Try
                ' Both lists must be non-empty before the dialog opens. The InfoException is
                ' caught below and shown as a message.
                If Userlist Is Nothing OrElse Userlist.Count = 0 Then Throw New InfoException("Weisen Sie zuerst den gewünschten Benutzern Rechte an dieser Gruppe zu!")

                Dim dlg = New CreateGroupOverrideUserSettingsDLG()

                If FUserlist Is Nothing OrElse FUserlist.Count = 0 Then Throw New InfoException("Weisen Sie zuerst den gewünschten neuen Benutzern Rechte an dieser Gruppe zu!")

                ' The DirectCast succeeds only if the store returns an actual List(Of User). Any
                ' other sequence type throws InvalidCastException, which is then shown as a
                ' message.
                dlg.UserList = DirectCast(FUserlist, List(Of ManagementData.User))
                dlg.GroupVM = Me.GroupVM
                dlg.Owner = Application.Current.MainWindow

                ' GetValueOrDefault treats a Nothing dialog result as cancel, so nothing is added.
                If dlg.ShowDialog().GetValueOrDefault Then
                    Dim uID = dlg.SelectedUser.UserID.ToString
                    Dim element = <Setting Description=<%= dlg.Description %>
                                      Application=<%= dlg.Application %>
                                      Configuration=<%= dlg.Configuration %>
                                      UserID=<%= uID %>
                                      UserName="">
                                  </Setting>
                    SetfUserName(element)
                    Add(element)
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Only elements(0) is edited, and it must be an XElement that is a child of this element
        ''' for ReplaceWith to take effect here.
        ''' </summary>
        Public Sub EditElement(ByRef elements As IList)
            Try
                Dim descriptionText As String = ""
                Dim applicationText As String = ""
                Dim configurationText As String = ""
                Dim el = CType(elements(0), XElement)

                If el.Attribute("Description") IsNot Nothing Then descriptionText = el.@Description.ToString
                If el.Attribute("Application") IsNot Nothing Then applicationText = el.@Application.ToString
                If el.Attribute("Configuration") IsNot Nothing Then configurationText = el.@Configuration.ToString

                If el.Attribute("UserID") IsNot Nothing Then
                    Dim uID = el.@UserID.ToString
                    Dim uGID = New Guid(uID)
                    If GetUser(uGID) IsNot Nothing Then
                        User = GetUser(uGID)
                    Else
                        ' The entry is dropped in memory only; it stays in the store until
                        ' SaveElement runs.
                        CType(elements(0), XElement).Remove()
                        Throw New InfoException("Der selektierte Benutzer hat auf diese Gruppe keinen Zugriff!")
                    End If
                Else
                    Throw New InfoException("Weisen Sie zuerst den gewünschten Benutzern Rechte an dieser Gruppe zu!")
                End If

                If Userlist Is Nothing OrElse Userlist.Count = 0 Then Throw New InfoException("Weisen Sie zuerst den gewünschten Benutzern Rechte an dieser Gruppe zu!")

                Dim dlg = New CreateGroupOverrideUserSettingsDLG()
                dlg.User = User
                dlg.UserList = DirectCast(Userlist, List(Of ManagementData.User))
                ' The user selection is locked, so an edit can change Description, Application and
                ' Configuration but not the user.
                dlg.cmbUser.IsEnabled = False
                dlg.GroupVM = Me.GroupVM
                dlg.Owner = Application.Current.MainWindow
                dlg.Description = descriptionText
                dlg.Application = applicationText
                dlg.Configuration = configurationText

                If dlg.ShowDialog().GetValueOrDefault Then
                    Dim uID = dlg.SelectedUser.UserID.ToString
                    Dim element = <Setting Description=<%= dlg.Description %>
                                      Application=<%= dlg.Application %>
                                      Configuration=<%= dlg.Configuration %>
                                      UserID=<%= uID %>
                                      UserName=""></Setting>
                    SetUserName(element)
                    Dim org = CType(elements(0), XElement)
                    ' ReplaceWith puts the new element at the original's position, so the order of
                    ' the settings is kept.
                    org.ReplaceWith(element)
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub
    End Class
End Namespace
