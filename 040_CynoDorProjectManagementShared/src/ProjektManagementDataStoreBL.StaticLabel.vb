Imports CynoDor.Project.ManagementData
Partial Public Class ProjektManagementDataStoreBL

#Region "StaticLabel-Operationen"


    Public Function CreateStaticLabel(ByVal group As Group, ByVal mapLayer As String, ByVal dataText As String, ByVal dataMax As Integer, ByVal dataSelect As String, ByVal dataShow As Boolean) As StaticLabel
        Dim result As StaticLabel = StaticLabel.CreateStaticLabel(Guid.NewGuid(), mapLayer)
        If group Is Nothing = False Then
            result.Group = Me.GetGroup(group.GroupID)
        End If
        ' Sort is one past the highest Sort in the group across all map layers; with no entries
        ' Max gives Nothing, so the first gets 1. Example: existing 1, 2, 5 gives 6. Without a group Sort is 1.
        result.Sort = If(group Is Nothing, 0, If((From s As StaticLabel In DataStore.StaticLabel Where s.Group.GroupID = group.GroupID Select s.Sort).Max, 0)) + 1
        result.DataText = dataText
        result.DataMax = dataMax
        result.DataSelect = dataSelect
        result.DataShow = dataShow
        ' Nothing here adds the new entry to the store; pass it to AddStaticLabel.
        Return result
    End Function

#Region "StaticLabel"

    Private Function GetStaticLabel(ByVal id As Guid) As StaticLabel
        ' Returns Nothing when no entry has this id.
        If (From s As StaticLabel In DataStore.StaticLabel Where s.StaticLabelID = id).Count > 0 Then
            Return (From s As StaticLabel In DataStore.StaticLabel Where s.StaticLabelID = id Select s).First()
        Else
            Return Nothing
        End If
    End Function


    Public Function GetStaticLabel(ByVal group As Group) As IEnumerable(Of StaticLabel)
        ' Sorted by map layer, then Sort; ToList runs the query now.
        Return (From s As StaticLabel In DataStore.StaticLabel Where s.Group.GroupID = group.GroupID Order By s.MapLayer, s.Sort Select s).ToList
    End Function

    ''' <summary>
    ''' StaticLabel aus Collection entfernen und Löschen vormerken.
    ''' </summary>
    ''' <param name="staticLabel">Statischer Beschriftungseintrag mit dem aktuellem Beschriftungsauftrag.</param>
    Public Sub DeleteStaticLabel(ByVal staticLabel As StaticLabel)
        For Each obj As StaticLabel In From s As StaticLabel In DataStore.StaticLabel Where s.StaticLabelID = staticLabel.StaticLabelID Select s
            Me.DataStore.DeleteObject(obj)
        Next
    End Sub

    ''' <summary>
    ''' Alle statischen Beschriftungseinträge von einem Beschriftungsauftrag und für eine bestimmte Karte löschen.
    ''' </summary>
    ''' <param name="groupId">Die Gruppen-Id des Beschriftungsauftrags.</param>
    ''' <param name="mapLayer">Das Karten-Kürzel (Städte-, Gemeinde-, Bezirkskarte, Arbeits- bzw. Sprachgebiet).</param>
    Public Sub DeleteStaticLabels(ByVal groupId As Guid, ByVal mapLayer As String)
        Dim result = From sl In Me.DataStore.StaticLabel
                     Where sl.Group.GroupID = groupId AndAlso sl.MapLayer = mapLayer
                     Select sl

        ' Entries are only marked for deletion until SaveChanges; no match deletes nothing.
        For Each staticLabel In result
            Me.DataStore.DeleteObject(staticLabel)
        Next
    End Sub

    ''' <summary>
    ''' Statisches Label zur Collection hinzufügen.
    ''' </summary>
    ''' <param name="staticLabel">Statisches Label, welches hinzugefügt werden soll.</param>
    Public Sub AddStaticLabel(ByVal staticLabel As StaticLabel)
        Me.DataStore.AddToStaticLabel(staticLabel)
    End Sub

    ''' <summary>
    ''' Geändertes statisches Label in der Collection aktualisieren.
    ''' </summary>
    ''' <param name="staticLabel">Statisches Label, welches aktualisiert werden soll.</param>
    ''' <param name="saveChanges">Gibt an, ob auch das StaticLabel gespeichert werden soll.</param>
    Public Sub SaveStaticLabel(ByVal staticLabel As StaticLabel, ByVal saveChanges As Boolean)
        ' An unknown id changes nothing and saves nothing.
        Dim originalStaticLabel As StaticLabel = GetStaticLabel(staticLabel.StaticLabelID)

        If originalStaticLabel Is Nothing = False Then
            ' Each field is copied only when it differs, so a label without real changes can keep
            ' its unchanged state and the check below skips the save.
            If originalStaticLabel.MapLayer <> staticLabel.MapLayer Then
                originalStaticLabel.MapLayer = staticLabel.MapLayer
            End If
            If originalStaticLabel.Sort <> staticLabel.Sort Then
                originalStaticLabel.Sort = staticLabel.Sort
            End If
            If originalStaticLabel.DataMax <> staticLabel.DataMax Then
                originalStaticLabel.DataMax = staticLabel.DataMax
            End If
            If originalStaticLabel.DataSelect <> staticLabel.DataSelect Then
                originalStaticLabel.DataSelect = staticLabel.DataSelect
            End If
            If originalStaticLabel.DataShow <> staticLabel.DataShow Then
                originalStaticLabel.DataShow = staticLabel.DataShow
            End If
            If originalStaticLabel.DataText <> staticLabel.DataText Then
                originalStaticLabel.DataText = staticLabel.DataText
            End If

            If saveChanges Then
                ' SaveChanges writes every pending change in the store, not just this label.
                If originalStaticLabel.EntityState = System.Data.Entity.EntityState.Modified Then
                    Me.SaveChanges()
                End If
            End If
        End If
    End Sub


#End Region

#End Region

#Region "UserInterface-daten"
    Public Function GetUserInterfaceItems(ByVal name As String) As IEnumerable(Of UserInterface)
        Return (From usrIntEntries In Me.DataStore.UserInterface
               Where usrIntEntries.Name = name
               Select usrIntEntries).ToList
    End Function

    Public Sub AddUserInterfaceItem(ByVal userInterfaceName As String, ByVal itemId As Integer)
        Dim usrIntEntries As IEnumerable(Of UserInterface) = GetUserInterfaceItems(userInterfaceName)
        ' Adds the pair of name and item only once; an existing pair is left as it is.
        If (From ui In usrIntEntries Where ui.ItemID = itemId).Any = False Then
            Dim userInterfaceEntry As UserInterface = UserInterface.CreateUserInterface(Guid.NewGuid(), userInterfaceName, itemId)
            Me.DataStore.AddToUserInterface(userInterfaceEntry)
        End If
    End Sub

    Public Sub DeleteUserInterfaceItem(ByVal userInterfaceName As String, ByVal itemId As Integer)
        ' Removes every entry with this item, duplicates included.
        Dim usrIntEntries As IEnumerable(Of UserInterface) = From ui In GetUserInterfaceItems(userInterfaceName) Where ui.ItemID = itemId
        For Each usrIntEntry In usrIntEntries
            Me.DataStore.DeleteObject(usrIntEntry)
        Next
    End Sub
#End Region

    Public Function SaveChanges() As Integer
        ' Returns the number of entries written.
        Return Me.DataStore.SaveChanges()
    End Function

End Class
