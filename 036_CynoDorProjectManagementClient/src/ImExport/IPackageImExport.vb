' Declares what a package import/export handler must provide: a project service proxy,
' authorization data, a title and a working directory. It also inherits IExceptionHandler for
' error handling.
Imports System.IO
Imports CynoDor.Extensions
Imports CynoDor.Gis.UpdateBase.Lib
Imports CynoDor.Project.Management.Client.Common
Imports CynoDor.Project.Management.Client.ImExport
Imports CynoDor.Project.Management.Shared

Namespace ImExport
    Public Interface IPackageImExport
        Inherits IExceptionHandler

#Region "eigenschaften"
        ReadOnly Property ProjectProxy As IProjectManagementServiceProxy
        ReadOnly Property ProjectDataAuthorization As ProjectDataAuthorization
        Property Title As String
        Property ImExportDir As DirectoryInfo
#End Region


#Region "Funktionen"

        ''' <summary>
        ''' Imports one package and reports success as a Boolean.
        ''' </summary>
        Function ExecuteImport(package As IPackage) As Boolean

        ''' <summary>
        ''' Exports the groups named by the given IDs and reports success as a Boolean.
        ''' </summary>
        Function ExecuteExport(groupIDs As List(Of Guid)) As Boolean

#End Region


    End Interface
End Namespace
