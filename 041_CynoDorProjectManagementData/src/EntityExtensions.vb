' Helpers for Entity Framework relationship types: iterating entities, loading related collections
' or references on demand, and filling an EntityCollection. ForEach and both LazyLoad overloads
' are extension methods. Add and ToEntityCollection are not, so they are called as ordinary module
' functions. LazyLoad on a collection returns the same collection, so it can be chained straight
' into a query or loop.
Imports System.Data.Entity.Core.Objects.DataClasses

Public Module EntityExtensions
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ForEach(Of T As {Class, IEntityWithRelationships})(collection As IEnumerable(Of T), action As Action(Of T))
        For Each item As T In collection
            Call action(item)
        Next
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function LazyLoad(Of T As {Class, IEntityWithRelationships})(collection As EntityCollection(Of T)) As EntityCollection(Of T)
        ' The IsLoaded check means Load runs only once per collection, so repeated calls don't
        ' query the store again.
        If Not collection.IsLoaded Then
            collection.Load()
        End If
        Return collection
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub LazyLoad(Of T As {Class, IEntityWithRelationships})(reference As EntityReference(Of T))
        If Not reference.IsLoaded Then
            reference.Load()
        End If
    End Sub


    ''' <summary>
    ''' Fügt eine Auflistung von Objekten in eine EntityCollection hinzu.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="collection"></param>
    ''' <param name="items"></param>
    Public Sub Add(Of T As {Class, IEntityWithRelationships})(collection As EntityCollection(Of T), items As IEnumerable(Of T))
        For Each item As T In items
            Call collection.Add(item)
        Next
    End Sub

    Public Function ToEntityCollection(Of T As {Class, IEntityWithRelationships})(items As IEnumerable(Of T)) As EntityCollection(Of T)
        ' The items are added in the order they are enumerated.
        Dim result As New EntityCollection(Of T)
        For Each item As T In items
            Call result.Add(item)
        Next
        Return result
    End Function
End Module
