Imports CynoDor.Gis.MapInfo

Namespace ViewModel
    ''' <summary>
    ''' Einstellungen des Tile-Service (Zoomstufen, Kachelhöhe, Anfrage- und Lesezeit); sie stehen in der
    ''' CynoDor-Ini, Abschnitt [TileService], und werden beim Ändern dort geschrieben.
    ''' </summary>
    Public Class TileServiceVM
        Inherits SharedUI.ViewModel.ViewModelBase

        Private Const Section As String = "TileService"

        Public Event CloseDialog(dlgOK As Boolean)

        Public Sub New(miGis As Application)
            MGis = miGis
        End Sub

        Public ReadOnly Property MGis As Application

        Public Property MinZoom As Integer
            Get
                Return Globals.Info.Ini.GetInteger(Section, "MinZoom", 0)
            End Get
            Set(value As Integer)
                Write("MinZoom", value)
            End Set
        End Property

        Public Property MaxZoom As Integer
            Get
                Return Globals.Info.Ini.GetInteger(Section, "MaxZoom", 19)
            End Get
            Set(value As Integer)
                Write("MaxZoom", value)
            End Set
        End Property

        Public Property TileHeight As Integer
            Get
                Return Globals.Info.Ini.GetInteger(Section, "TileHeight", 256)
            End Get
            Set(value As Integer)
                Write("TileHeight", value)
            End Set
        End Property

        Public Property RequestTime As Integer
            Get
                Return Globals.Info.Ini.GetInteger(Section, "RequestTime", 30)
            End Get
            Set(value As Integer)
                Write("RequestTime", value)
            End Set
        End Property

        Public Property ReadTime As Integer
            Get
                Return Globals.Info.Ini.GetInteger(Section, "ReadTime", 30)
            End Get
            Set(value As Integer)
                Write("ReadTime", value)
            End Set
        End Property

        Private Sub Write(key As String, value As Integer)
            Globals.Info.Ini.WriteInteger(Section, key, value)
            RaisePropertyChanged(key)
        End Sub
    End Class
End Namespace
