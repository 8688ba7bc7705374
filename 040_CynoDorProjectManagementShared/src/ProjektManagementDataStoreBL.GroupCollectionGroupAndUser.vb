Imports CynoDor.Project.ManagementData
Imports CynoDor.Gis.[Shared]
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports CynoDor.Project.ManagementData.EntityExtensions

Partial Public Class ProjektManagementDataStoreBL

#Region "Gruppen Kollektion"

#Region "GroupCollectionGroup"

    Public Sub AddGroup2GroupCollections(ByVal grp As Group)
        For Each gcg As GroupCollectionGroup In ( _
            From gcg2 In DataStore.GroupCollectionGroup _
            Where gcg2.Group.GroupID = grp.GroupID _
            Select gcg2).ToList()

            gcg.GroupCollectionReference.LazyLoad()

            Dim metadata As XElement
            If gcg.GroupCollection.MetaData IsNot Nothing Then
                metadata = XElement.Parse(gcg.GroupCollection.MetaData)
            Else
                metadata = New XElement("MetaData", _
                                     New XElement("Group", _
                                                  ""))
            End If
            Dim counter = (From p In metadata.Descendants("Group")
            Where p.Attribute("GroupID") IsNot Nothing AndAlso p.Attribute("GroupID").Value.Equals(grp.Name)).Count()

            If counter = 0 Then
                Dim firstGroup = metadata.Elements("Group").First()

                Dim z = New XElement("Group", _
                           New XAttribute("GroupID", grp.Name), _
                           New XAttribute("Action", "DeletedGroup"), _
                           "")

                firstGroup.Add(z)

            End If

            ' Save the Meta Data
            gcg.GroupCollection.MetaData = metadata.ToString()

            Me.SaveChanges()
        Next

    End Sub

    Private Function CreateGroupCollectionGroup() As GroupCollectionGroup

        Return GroupCollectionGroup.CreateGroupCollectionGroup _
               (Guid.NewGuid())

    End Function

    Private Function CreateGroupCollectionGroup(grpCollection As GroupCollection, grp As Group) As GroupCollectionGroup
        Dim gcg = CreateGroupCollectionGroup()

        gcg.GroupCollection = grpCollection
        gcg.Group = grp

        Return gcg
    End Function

    Private Sub AddToGroupCollectionGroup(grpCollectionGroup As GroupCollectionGroup)
        DataStore.AddToGroupCollectionGroup(grpCollectionGroup)
        'добавляется в EntitySet таблицы GroupCollectionGroup
    End Sub


    Public Sub AddToGroupCollectionGroup(ByVal groupCollection As GroupCollection, ByVal group As Group)
        AddToGroupCollectionGroup(CreateGroupCollectionGroup(groupCollection, group))
    End Sub


    Private Function GetGroupCollectionGroup(groupCollectionGroupId As Guid) As GroupCollectionGroup

        If (From p In DataStore.GroupCollectionGroup _
            Where p.GroupCollectionGroupID = groupCollectionGroupId).Count > 0 Then

            Return (From p In DataStore.GroupCollectionGroup
                        Where p.GroupCollectionGroupID = groupCollectionGroupId).First

        End If

        Return Nothing

    End Function

    Public Sub DeleteGroupCollectionGroup(groupCollectionGroupId As Guid)
        Dim agc = GetGroupCollectionGroup(groupCollectionGroupId)

        If (agc IsNot Nothing) Then
            DataStore.DeleteObject(agc)
        End If
    End Sub

#End Region

#End Region

#Region "User"

    Public Function GetUser() As IQueryable(Of User)

        Dim ret = (From u In (DataStore.User) _
                    Order By u.Name _
                    Select u)

        Return ret

    End Function

    Public Function GetUser(userId As Guid) As User
        Dim ret = (From u In (DataStore.User) _
                    Where u.UserID = userId _
                    Select u).ToList

        Dim foundUser As User = Nothing

        If (ret.Count > 0) Then
            foundUser = ret(0)
        End If

        Return foundUser

    End Function


    Public Function GetUser(name As String) As User
        Dim ret = (From u In (DataStore.User) _
                       Where u.Name = name _
                       Select u)

        Return If(ret.Count > 0, ret.First, Nothing)
    End Function


    ''' <summary>
    ''' Rückgabe eines Users mit dem übergebenen Namen und Passwort bzw. Nothing
    ''' </summary>
    Public Function GetUser(name As String, password As String) As User
        Dim username = name
        Dim passwd = String.Empty

        passwd = Helper.EncryptPasswordCaseInsensitive(password)

        Dim ret = (From u In (DataStore.User) _
                       Where u.Name.ToLower() = username.ToLower() _
                       AndAlso u.Password = passwd _
                       Select u)

        Return If(ret.Count > 0, ret.First, Nothing)

    End Function


#End Region


End Class
