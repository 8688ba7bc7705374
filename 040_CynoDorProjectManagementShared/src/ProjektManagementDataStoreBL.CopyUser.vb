' Copies a user into a new user with its group memberships, application data and metadata. It also
' stamps the current time as last opened on a group collection or a group, and records a table in
' the XML metadata of the group collections that hold its group. Every method works against the
' shared DataStore. Only the two last-opened setters call SaveChanges; CopyUser and
' AddTable2GroupCollections change or attach entities without saving them here.
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

    ''' <summary>
    ''' Returns Nothing when no user matches userId. Otherwise it returns the new user, built from
    ''' the source user's fields, groups, application data and metadata.
    ''' </summary>
    Public Function CopyUser(userId As Guid) As User
        Dim tmpUser = GetUser(userId)

        If tmpUser Is Nothing Then Return Nothing

        'reload group
        tmpUser.UserUserGroup.LazyLoad()
        ' CheckUserName is passed as a callback, so the copy's name is derived from the source
        ' name by GetNextCopyName.
        Dim copyUserName = GetNextCopyName(tmpUser.Name, AddressOf CheckUserName, True)
        ' Admin, Project and City are carried over, while the second argument is an empty string
        ' rather than a value from the source user.
        Dim newUser = CreateUser(copyUserName, "", tmpUser.Admin, tmpUser.Project, tmpUser.City)
        ' Each of the twenty address columns and the description is copied one by one, so a new
        ' column on User needs its own line here.
        newUser.AddressColumn1 = tmpUser.AddressColumn1
        newUser.AddressColumn2 = tmpUser.AddressColumn2
        newUser.AddressColumn3 = tmpUser.AddressColumn3
        newUser.AddressColumn4 = tmpUser.AddressColumn4
        newUser.AddressColumn5 = tmpUser.AddressColumn5
        newUser.AddressColumn6 = tmpUser.AddressColumn6
        newUser.AddressColumn7 = tmpUser.AddressColumn7
        newUser.AddressColumn8 = tmpUser.AddressColumn8
        newUser.AddressColumn9 = tmpUser.AddressColumn9
        newUser.AddressColumn10 = tmpUser.AddressColumn10
        newUser.AddressColumn11 = tmpUser.AddressColumn11
        newUser.AddressColumn12 = tmpUser.AddressColumn12
        newUser.AddressColumn13 = tmpUser.AddressColumn13
        newUser.AddressColumn14 = tmpUser.AddressColumn14
        newUser.AddressColumn15 = tmpUser.AddressColumn15
        newUser.AddressColumn16 = tmpUser.AddressColumn16
        newUser.AddressColumn17 = tmpUser.AddressColumn17
        newUser.AddressColumn18 = tmpUser.AddressColumn18
        newUser.AddressColumn19 = tmpUser.AddressColumn19
        newUser.AddressColumn20 = tmpUser.AddressColumn20
        newUser.Description = tmpUser.Description

        ' The source user's groups come from joining UserGroup with that user's UserUserGroup
        ' rows, sorted by name, so the copy is added to them in alphabetical order.
        Dim lstUg = (From ug In DataStore.UserGroup
                     Join uug In (From uu In DataStore.UserUserGroup Where uu.User.UserID = tmpUser.UserID) On ug Equals uug.UserGroup
                     Order By ug.Name Select ug).ToList

        For Each ug In lstUg
            AddUserToUserGroup(newUser, ug, False)
        Next

        ' Each entry's application reference is loaded first so that CynoDorApplication.Name can
        ' be read in the loop below.
        Dim lstUserAppData = tmpUser.UserAppData.LazyLoad()
        For Each uap In lstUserAppData
            uap.CynoDorApplicationReference.LazyLoad()
        Next
        Dim userAppDataQuery = From uap In tmpUser.UserAppData Where True Select uap

        If userAppDataQuery.Count > 0 Then
            Dim newUserAppData As UserAppData
            For i As Integer = 0 To userAppDataQuery.Count - 1
                ' Each entry is re-created with a new Guid and the same Key and Value. Its
                ' application is then looked up again by name in DataStore, and First throws if no
                ' application has that name.
                newUserAppData = UserAppData.CreateUserAppData(Guid.NewGuid(), userAppDataQuery(i).Key, userAppDataQuery(i).Value)

                Dim tmpAppName = userAppDataQuery(i).CynoDorApplication.Name

                Dim dbCynoDorApps = From ga In DataStore.CynoDorApplication Where ga.Name = tmpAppName Select ga

                Dim tmpCynoDorApp = dbCynoDorApps.First

                ' Setting User and CynoDorApplication attaches the new row to the copy, so nothing
                ' from this loop needs to be kept.
                newUserAppData.User = newUser
                newUserAppData.CynoDorApplication = tmpCynoDorApp

            Next

        End If

        tmpUser.UserMetaData.LazyLoad()
        Dim userMetaDataQuery = From um In tmpUser.UserMetaData Where True Select um

        If userMetaDataQuery.Count > 0 Then
            For Each uMeta In userMetaDataQuery
                ' Metadata entries get new ids but keep Key, Value and Category.
                Dim newUserMeta = UserMetaData.CreateUserMetaData(Guid.NewGuid, uMeta.Key, uMeta.Value)
                newUserMeta.Category = uMeta.Category
                newUserMeta.User = newUser
            Next

        End If
        Return newUser
    End Function


    Public Function SetGroupCollectionLastOpened(grpcolId As Guid) As Boolean

        Dim cGC = (From gc In DataStore.GroupCollection Where gc.GroupCollectionID = grpcolId Select gc)

        ' Only an exact single match counts; with zero matches it returns False and nothing is
        ' saved.
        If cGC.Count = 1 Then
            cGC.First().LastOpened = Date.Now
            SaveChanges()
            Return True
        End If
        Return False
    End Function


    Public Function SetGroupLastOpened(grpId As Guid) As Boolean

        Dim tmpGroup = (From g In DataStore.Group Where g.GroupID = grpId Select g).FirstOrDefault

        ' FirstOrDefault gives Nothing for an unknown id, which leads to False.
        If tmpGroup.IsNotNull Then
            tmpGroup.LastOpened = Date.Now
            SaveChanges()
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' Missing or null MetaData starts from an empty MetaData/Tables skeleton. A Table element with
    ''' action AddMap is added only for a mappable table whose TableID is not yet listed.
    ''' </summary>
    Private Sub AddTable2GroupCollections(tbl As Table)
        tbl.Group.GroupCollectionGroup.LazyLoad()
        For Each grpcolGrp In tbl.Group.GroupCollectionGroup
            grpcolGrp.GroupCollectionReference.LazyLoad()
            'Metdata auslesen

            Dim meta As XElement
            If grpcolGrp.GroupCollection.MetaData IsNot Nothing Then
                meta = XElement.Parse(grpcolGrp.GroupCollection.MetaData)
            Else
                meta = <MetaData><Tables></Tables></MetaData>
            End If

            Dim cTbls = meta.Descendants(XName.Get("Tables", "")).Count
            ' Descendants searches the whole tree; when no Tables element exists anywhere, one is
            ' appended under the root.
            If cTbls = 0 Then
                meta.Add(<Tables></Tables>)
            End If

            Dim cTbl = (From t In meta.Descendants(XName.Get("Table", "")) Where t.@TableID = tbl.TableID.ToString())

            cTbls = cTbl.Count

            If cTbls = 0 Then
                If tbl.IsMappable Then
                    Dim tablesChild As XElement = meta.Elements(XName.Get("Tables", "")).First()
                    tablesChild.Add(<Table TableID=<%= tbl.TableID %> Action="AddMap"></Table>)
                End If
            End If

            ' The XML is serialized back into MetaData even when no element was added.
            grpcolGrp.GroupCollection.MetaData = meta.ToString

        Next
    End Sub

End Class
