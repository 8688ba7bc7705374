Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports CynoDor.Contracts.Collections
Imports CynoDor.Contracts.Update

Namespace ViewModel
    ''' <summary>
    ''' Keyed observable list of update entries with a second index, _versions, that groups entries
    ''' by version and component name. IndexOfFirstHistoricItem counts the non-historic entries
    ''' added through Add.
    ''' </summary>
    Public Class UpdateInfoModelCollection
        Inherits ObservableKeyCollection(Of String, UpdateInfoModel)

#Region "Private fields"
        ''' <summary>
        ''' Message entries are never put into this index, so ContainsVersion, GetFirstItem and
        ''' RemoveFirst never see them.
        ''' </summary>
        Private ReadOnly _versions As UpdateInfoModelKeyCollection
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Creates a new Instance of <see cref="UpdateInfoModelCollection"/>.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            _versions = New UpdateInfoModelKeyCollection()
            Me.IndexOfFirstHistoricItem = 0

            ' _versions is kept in step by this handler and not by Add and Remove, so it follows
            ' every Add or Remove notification the base raises.
            AddHandler CollectionChanged, AddressOf list_Changed
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Adds an <see cref="UpdateInfoModel"/> to the collection.
        ''' </summary>
        ''' <param name="uim"></param>
        Public Overloads Sub Add(uim As UpdateInfoModel)
            MyBase.Add(uim)
            ' Only non-historic entries count. If entries are added newest-first and current
            ' before historic, the count equals the first historic index: two current entries and
            ' then one historic give 2.
            If uim.FileState <> UpdateFileStates.IsHistoricItem Then
                Me.IndexOfFirstHistoricItem += 1
            End If
        End Sub

        ''' <summary>
        ''' Removes a <see cref="UpdateInfoModel"/> from this collection.
        ''' </summary>
        ''' <param name="uim">The instance of <see cref="UpdateInfoModel"/> to remove.</param>
        ''' <returns>true if <paramref name="uim"/> was successfully removed; otherwise, false. This method returns false if <paramref name="uim"/> is not found in the original collection.</returns>
        Public Overloads Function Remove(uim As UpdateInfoModel) As Boolean
            ' Mirrors Add: only a non-historic entry moves the counter back.
            Dim removed As Boolean = MyBase.Remove(uim)
            If removed AndAlso uim.FileState <> UpdateFileStates.IsHistoricItem Then
                Me.IndexOfFirstHistoricItem -= 1
            End If
            Return removed
        End Function

        ''' <summary>
        ''' Returns the newest version of all items.
        ''' </summary>
        ''' <param name="componentName">The name of the component, to look for the newest version.</param>
        ''' <returns>The newest version.</returns>
        Public Function GetNewestVersion(componentName As String) As UpdateService.VersionNumber2
            ' Stays Nothing when the list is empty or no entry has this component name.
            Dim newestVersion As UpdateService.VersionNumber2 = Nothing

            For Each uim In Values
                If componentName = uim.ComponentName Then
                    ' The first match is taken even if its version is Nothing. Any later match
                    ' then replaces it, so the result is Nothing only when every match has no
                    ' version.
                    If IsNothing(newestVersion) Then
                        newestVersion = uim.NewestVersion
                    Else
                        If IsNothing(uim.NewestVersion) Then Continue For
                        If uim.NewestVersion.CompareTo(newestVersion) > 0 Then
                            newestVersion = uim.NewestVersion
                        End If
                    End If
                End If
            Next

            Return newestVersion
        End Function

        ''' <summary>
        ''' Returns the newest version of all media.
        ''' </summary>
        ''' <returns>The newest version.</returns>
        Public Function GetNewestVersion() As UpdateService.VersionNumber2
            ' Same as above, but over every entry regardless of component or file state.
            Dim newestVersion As UpdateService.VersionNumber2 = Nothing

            For Each uim In Values
                If IsNothing(newestVersion) Then
                    newestVersion = uim.NewestVersion
                Else
                    If IsNothing(uim.NewestVersion) Then Continue For
                    If uim.NewestVersion.CompareTo(newestVersion) > 0 Then
                        newestVersion = uim.NewestVersion
                    End If
                End If
            Next

            Return newestVersion
        End Function

        Public Function ContainsVersion(version As UpdateService.VersionNumber2, componentName As String) As Boolean
            Return _versions.ContainsKey(New KeyValuePair(Of UpdateService.VersionNumber2, String)(version, componentName))
        End Function

        ''' <summary>
        ''' Determines wether this collection contains a <see cref="UpdateInfoModel"/> from the same Component with a newer version as the given <paramref name="uim"/>,
        ''' </summary>
        ''' <param name="uim">The <see cref="UpdateInfoModel"/> to compare.</param>
        ''' <returns>True, if there is a newer version in the collection with the same ComponentName as in <paramref name="uim"/>; otherwise false.</returns>
        Public Function ContainsComponentWithNewerVersion(uim As UpdateInfoModel) As Boolean
            ' Historic entries never count as newer. An equal version does not count either,
            ' because the comparison must be greater than zero.
            Dim filteredResult = From u As UpdateInfoModel In Me.Values
                                 Where u.ComponentName.IsEqual(uim.ComponentName, True) _
                                   AndAlso u.FileState <> UpdateFileStates.IsHistoricItem _
                                   AndAlso u.NewestVersion.CompareTo(uim.NewestVersion) > 0
            Return filteredResult.Count > 0
        End Function

        Public Function RemoveFirst(version As UpdateService.VersionNumber2, componentName As String) As Boolean
            ' The first entry is the earliest added one still in its group.
            Dim uim As UpdateInfoModel = _versions.GetFirstItem(version, componentName)
            If IsNothing(uim) Then Return False
            Return Remove(uim)
        End Function

        Public Function GetFirstItem(version As UpdateService.VersionNumber2, componentName As String) As UpdateInfoModel
            Return _versions.GetFirstItem(version, componentName)
        End Function

        ''' <summary>
        ''' Refresh the CommandMode property in every ViewModel.
        ''' </summary>
        ''' <param name="mode">The new Value.</param>
        Public Sub RefreshCommandMode(mode As DoCommandMode)
            For Each uim In Values
                uim.CommandMode = mode
            Next
        End Sub

        ''' <summary>
        ''' Clean the list from all Items, which are older then the given Info.
        ''' </summary>
        ''' <param name="downloadedInfo"></param>
        Public Sub CleanList(downloadedInfo As UpdateInfoModel)
            ' Only current entries of the same component that are strictly older are removed. The
            ' downloaded entry and historic entries stay.
            Dim itemsToRemove = From u In Me.Values
                                Where u.ComponentName = downloadedInfo.ComponentName _
                                  AndAlso u.NewestVersion.CompareTo(downloadedInfo.NewestVersion) < 0 _
                                  AndAlso u.FileState <> UpdateFileStates.IsHistoricItem
                                Select u

            ' ToList takes a snapshot first, because Remove changes Values while the query would
            ' still be reading it.
            For Each uim In itemsToRemove.ToList()
                Me.Remove(uim)
            Next
        End Sub


#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the index of the first item, which is a historic item.<br/>
        ''' In a newest-first ordered collection, all items with a lower index are newer, all items with a hight index are older.
        ''' </summary>
        ''' <value>
        ''' The index of the first item, which is a historic item.
        ''' </value>
        Public Property IndexOfFirstHistoricItem As Int32
#End Region

#Region "Events"
        ''' <summary>
        ''' Wird ausgelöst, wenn sich der Inhalt der List verändert.
        ''' </summary>
        ''' <param name="sender">Das auslösende Objekt.</param>
        ''' <param name="e">Die Ereignisdaten.</param>
        Private Sub list_Changed(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' Only Add and Remove update _versions. Replace, Move and Reset leave it unchanged.
            Select Case e.Action
                Case NotifyCollectionChangedAction.Add
                    For Each item As Object In e.NewItems
                        Dim uim = TryCast(item, UpdateInfoModel)
                        If Not IsNothing(uim) Then
                            ' Add this UpdateInfoModel to the _versions list, if it is not used as a message.
                            If Not uim.IsUsedAsMessage Then
                                _versions.Add(uim)
                            End If
                        End If
                    Next

                Case NotifyCollectionChangedAction.Remove
                    For Each item As Object In e.OldItems
                        Dim uim = TryCast(item, UpdateInfoModel)
                        ' Removing an entry that was never grouped, such as a message, leaves the
                        ' groups as they are.
                        If Not IsNothing(uim) Then

                            ' Remove this UpdateInfoModel from the _versions list.
                            _versions.Remove(uim)
                        End If
                    Next
                Case Else : Return
            End Select
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Groups entries by the pair of NewestVersion and ComponentName. Add creates a group before
    ''' filling it and Remove deletes a group once it is empty, so no stored list stays empty.
    ''' </summary>
    Public Class UpdateInfoModelKeyCollection
        Inherits Dictionary(Of KeyValuePair(Of UpdateService.VersionNumber2, String), List(Of UpdateInfoModel))

        Public Function GetFirstItem(version As UpdateService.VersionNumber2, componentName As String) As UpdateInfoModel
            ' The Count check still guards an empty list, even though Remove normally drops such
            ' groups.
            If Contains(version, componentName) AndAlso Me.Item(New KeyValuePair(Of UpdateService.VersionNumber2, String)(version, componentName)).Count > 0 Then
                Return Me.Item(New KeyValuePair(Of UpdateService.VersionNumber2, String)(version, componentName))(0)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Adds an <see cref="UpdateInfoModel"/> to the collection.
        ''' </summary>
        ''' <param name="uim">The <see cref="UpdateInfoModel"/> top add.</param>
        Public Overloads Sub Add(uim As UpdateInfoModel)
            ' The key is built from the current NewestVersion and ComponentName. Remove rebuilds
            ' it the same way, so both must not change while the entry is stored.
            If Not Contains(uim.NewestVersion, uim.ComponentName) Then
                MyBase.Add(New KeyValuePair(Of UpdateService.VersionNumber2, String)(uim.NewestVersion, uim.ComponentName), New List(Of UpdateInfoModel))
            End If
            Me.Item(New KeyValuePair(Of UpdateService.VersionNumber2, String)(uim.NewestVersion, uim.ComponentName)).Add(uim)
        End Sub

        ''' <summary>
        ''' Removes a <see cref="UpdateInfoModel"/> from this collection. If the Group is empty after remove, the group is deleted.
        ''' </summary>
        ''' <param name="uim">The instance of <see cref="UpdateInfoModel"/> to remove.</param>
        Public Overloads Sub Remove(uim As UpdateInfoModel)
            If Contains(uim.NewestVersion, uim.ComponentName) Then
                Me.Item(New KeyValuePair(Of UpdateService.VersionNumber2, String)(uim.NewestVersion, uim.ComponentName)).Remove(uim)
                If Me.Item(New KeyValuePair(Of UpdateService.VersionNumber2, String)(uim.NewestVersion, uim.ComponentName)).Count = 0 Then
                    MyBase.Remove(New KeyValuePair(Of UpdateService.VersionNumber2, String)(uim.NewestVersion, uim.ComponentName))
                End If
            End If
        End Sub

        Public Overloads Function Contains(version As UpdateService.VersionNumber2, componentName As String) As Boolean
            Return Me.ContainsKey(New KeyValuePair(Of UpdateService.VersionNumber2, String)(version, componentName))
        End Function
    End Class
End Namespace
