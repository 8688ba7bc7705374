Imports CynoDor.Gis

Namespace CynoDor.Exporter
    ''' <summary>
    ''' Zugriff auf MapInfo Pro über CynoDor.Gis: DataGis (Tabellen, Selektion, Daten) und AppGis (MapBasic, Tabellenliste).
    ''' Beide werden beim ersten Zugriff angelegt und danach wiederverwendet.
    ''' </summary>
    Public Class GetInfo

        Private Shared _dataGis As Gis.MapInfo.Data
        Private Shared _appGis As Gis.MapInfo.Application

        Public Shared ReadOnly Property DataGis As Gis.MapInfo.Data
            Get
                If _dataGis Is Nothing Then
                    _dataGis = New Gis.MapInfo.Data()
                End If
                Return _dataGis
            End Get
        End Property

        Public Shared ReadOnly Property AppGis As Gis.MapInfo.Application
            Get
                If _appGis Is Nothing Then
                    _appGis = New Gis.MapInfo.Application()
                End If
                Return _appGis
            End Get
        End Property

    End Class
End Namespace
