' Looks up Macro entities in the DataStore by name, type and group membership, with groups matched
' through the GroupMacro link entities. The single-macro lookups return the first match or
' Nothing. The type- and group-filtered list lookups materialise their query with ToList, then run
' LazyLoad over each macro's GroupMacro links, each link's GroupReference and the linked group's
' GroupFolderReference before returning.
Imports System.Linq.Expressions
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity
Imports System.Security.AccessControl
Imports CynoDor.Contracts
Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports CynoDor.Project.Management.Shared.ProjektManagementDataStoreBL
Imports CynoDor.Shared
Imports MapInfo.Data
Imports CynoDor.Data.SqlServer
Imports MapInfo.Geometry
Imports CynoDor.Project.Management.Shared.ProjektManagementDataStoreBL.Models
Imports System.ServiceModel

Partial Public Class ProjektManagementDataStoreBL : Implements IDisposable


#Region "Makros"


#Region "Makros - Lesen"
    ''' <summary>
    ''' öffentliches Makro anhand des Makronamens holen
    ''' </summary>
    ''' <param name="name">Makroname</param>
    ''' <param name="group">Gruppe</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMacro(ByVal name As String, ByVal group As CynoDor.Project.ManagementData.Group) As CynoDor.Project.ManagementData.Macro


        ' The name must match exactly, and Any accepts a macro with at least one link to the
        ' group's GroupID. For example, a macro linked to groups 3 and 7 is found for group 7.
        ' Without an ordering, it is not fixed which macro is returned when several qualify.
        ' Nothing is returned when none qualify.
        GetMacro = Me.DataStore.Macro.Where(Function(m) m.Name = name AndAlso m.GroupMacro.Any(Function(gm) gm.Group.GroupID = group.GroupID)).FirstOrDefault

    End Function

    ''' <summary>
    ''' Makro anhand des  Makronamens holen
    ''' </summary>
    ''' <param name="name">Makroname</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMacro(ByVal name As String) As CynoDor.Project.ManagementData.Macro

        ' Ignores groups entirely. If several macros share the name, FirstOrDefault returns one of
        ' them, and Nothing when there is none.
        GetMacro = Me.DataStore.Macro.Where(Function(m) m.Name = name).FirstOrDefault

    End Function

    ''' <summary>
    ''' Alle Makros holen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMacros() As List(Of CynoDor.Project.ManagementData.Macro)

        ' Unlike the filtered overloads, this returns the macros without running LazyLoad over
        ' their group links.
        GetMacros = Me.DataStore.Macro.ToList

    End Function

    ''' <summary>
    ''' Makros eines bestimmten Typs holen
    ''' </summary>
    ''' <param name="macroType">Typ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMacros(ByVal macroType As Integer) As List(Of CynoDor.Project.ManagementData.Macro)

        Dim list As List(Of CynoDor.Project.ManagementData.Macro)

        ' The query runs once at ToList, so the loop below works on materialised entities and not
        ' on the open query.
        list = (From m In Me.DataStore.Macro
                Where m.Type = macroType
                Select m).ToList

        ' Group data is prepared macro by macro. Every link of a macro is covered, not only links
        ' to a particular group.
        For Each macro As CynoDor.Project.ManagementData.Macro In list

            macro.GroupMacro.LazyLoad
            For Each gm As GroupMacro In macro.GroupMacro
                gm.GroupReference.LazyLoad
                ' This step depends on the previous line, because gm.Group is dereferenced here to
                ' reach its folder reference.
                gm.Group.GroupFolderReference.LazyLoad
            Next

        Next

        GetMacros = list

    End Function

    ''' <summary>
    ''' Makros eines bestimmten Typs einer Gruppe holen
    ''' </summary>
    ''' <param name="macroType">Typ</param>
    ''' <param name="group">Gruppe</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMacros(ByVal macroType As Integer, ByVal group As CynoDor.Project.ManagementData.Group) As List(Of CynoDor.Project.ManagementData.Macro)

        Dim list As List(Of CynoDor.Project.ManagementData.Macro)

        ' The join yields one row per matching GroupMacro link and there is no Distinct. A macro
        ' linked twice to the same group therefore appears twice in the list.
        list = (From m In Me.DataStore.Macro
                Join gm In Me.DataStore.GroupMacro On m.MacroID Equals gm.Macro.MacroID
                Where gm.Group.GroupID = group.GroupID AndAlso m.Type = macroType
                Select m).ToList

        For Each macro As CynoDor.Project.ManagementData.Macro In list

            macro.GroupMacro.LazyLoad
            For Each gm As GroupMacro In macro.GroupMacro
                gm.GroupReference.LazyLoad
                gm.Group.GroupFolderReference.LazyLoad
            Next

        Next

        GetMacros = list

    End Function

    ''' <summary>
    ''' Makros einer Gruppe holen
    ''' </summary>
    ''' <param name="group">Gruppe</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMacros(ByVal group As CynoDor.Project.ManagementData.Group) As List(Of CynoDor.Project.ManagementData.Macro)

        Dim list As List(Of CynoDor.Project.ManagementData.Macro)

        ' This is the same join without the type filter, so every macro type linked to the group
        ' is returned. Duplicate links give duplicate entries here as well.
        list = (From m In Me.DataStore.Macro
                Join gm In Me.DataStore.GroupMacro On m.MacroID Equals gm.Macro.MacroID
                Where gm.Group.GroupID = group.GroupID
                Select m).ToList

        For Each macro As CynoDor.Project.ManagementData.Macro In list

            macro.GroupMacro.LazyLoad
            For Each gm As GroupMacro In macro.GroupMacro
                gm.GroupReference.LazyLoad
                gm.Group.GroupFolderReference.LazyLoad
            Next

        Next

        ' The result is an empty list, not Nothing, when the group has no linked macros.
        GetMacros = list

    End Function

#End Region


#End Region


End Class
