' Lists the MapInfo windows through a count from NumWindows() and centres a map with a Set Map
' Center command. The two members marked obsolete always throw.
Imports CynoDor.Contracts.Gis.IGisApplication

Namespace MapInfo
Partial Public Class Application
    Inherits BaseApplicationGis

    Private Class WindowsInfo
        Inherits BaseWindowsInfo

        Private ReadOnly Property MIAppGis As Application

        Public Sub New(ByVal gisApp As Application)
            MIAppGis = gisApp
        End Sub


        <Obsolete()>
        Public Overrides ReadOnly Property FrontMapWindowId As Integer
            Get
                Throw New NotImplementedException("FrontMapWindowID")
            End Get
        End Property

        <Obsolete()>
        Public Overrides ReadOnly Property FrontMapWindowName As String
            Get
                Throw New NotImplementedException("FrontMapWindowName")
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Count = CInt(MIAppGis.MiEval("NumWindows()", False))
            End Get
        End Property

        Public Overrides Sub SetMapCenter(ByVal x As String, ByVal y As String, ByVal zoom As Integer, ByVal unit As String)
            ' The coordinates are inserted as given, so they must already be formatted for
            ' MapBasic; only the unit name is quoted.
            MIAppGis.MiDo($"Set Map Center({x}, {y}) Zoom {zoom} Units {MIAppGis.HandleQuotes(unit)}")
        End Sub
    End Class

End Class
End Namespace
