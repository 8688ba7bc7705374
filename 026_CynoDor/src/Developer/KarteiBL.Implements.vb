Option Strict On
Option Explicit On

Imports CynoDor.Contracts.Developer
Imports CynoDor.Data
Imports CynoDor.Data.Misc
Imports CynoDor.Shared
Imports CynoDor.Data.Access
Imports CynoDor.Gis.Shared
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Contracts.Application
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.ProjectManagement
Imports CynoDor.Extensions
Imports Microsoft.VisualBasic


Namespace Developer


    Partial Public Class KarteiBL
        Implements IKarteiBl

    End Class
End Namespace
