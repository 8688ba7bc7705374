Imports MapInfo.Types

Namespace Global.CynoDor.Developer

    ''' <summary>
    ''' The Globals the add-in parts 042 (Project2.EntryPoints) and 043 (ProjectX.EntryPoints) start with
    ''' (Developer.Globals.Init(miPro, mbApp)) and read as Developer.Globals.Info: one instance over the MapInfo
    ''' session, with the project-management Globals' settings, data store, logging and GIS objects.
    ''' </summary>
    Public Class Globals
        Inherits Global.CynoDor.Project.Management.Shared.Globals

        ''' <summary>
        ''' Nothing until Init runs; every Init replaces it.
        ''' </summary>
        Public Shared Property Info As Globals

        Public Shared Sub Init(miPro As IMapInfoPro, mbApplication As IMapBasicApplication)
            Info = New Globals(miPro, mbApplication)
        End Sub

        Private Sub New(miPro As IMapInfoPro, mbApplication As IMapBasicApplication)
            MyBase.New(miPro, mbApplication)
        End Sub

    End Class

End Namespace
