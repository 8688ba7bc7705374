' Keeps one shared application context, built from the GIS objects by Init and read through Info,
' plus the ribbon file name.
Imports CynoDor.Project.Management.Shared
Imports MapInfo.Types
Imports BaseGlobals = CynoDor.Project.Management.Shared.Globals

Public Class Globals
    Inherits BaseGlobals

    Private Shared _globals As Globals

    Public Shared ReadOnly Property Info As Globals
        Get
            ' Nothing until Init runs; every Init call replaces the instance.
            Return _globals
        End Get
    End Property

    Private Sub New(miPro As IMapInfoPro, mbApp As IMapBasicApplication)
        MyBase.New(miPro, mbApp)

    End Sub

    Public Shared Sub Init(miApp As IMapInfoPro, mbApp As IMapBasicApplication, ribbonFile As String)
        _globals = New Globals(miApp, mbApp)
        RibbonFileName = ribbonFile
    End Sub


    Public Shared Property RibbonFileName As String
End Class
