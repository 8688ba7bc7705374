''' <summary>
''' The card's application context: Globals.Info (and Info inside CynoDor.Developer) is the ApplicationInfoDev of the
''' running program (028's ApplicationInfoWin, or one set up by ApplicationInfoDev.Init).
''' </summary>
Friend Module Globals

    Friend ReadOnly Property Info As ApplicationInfoDev
        Get
            Return ApplicationInfoDev.GetInfoDev
        End Get
    End Property

    ''' <summary>The project-management application info (040) the context is built on.</summary>
    Friend ReadOnly Property AppInfo As CynoDor.Project.Management.Shared.ApplicationInfo
        Get
            Return CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo
        End Get
    End Property

End Module
