' Gives the window-list view of the owning Application. Count evaluates NumWindows(). SetMapCenter
' issues one Set Map statement, and the two obsolete members throw NotImplementedException.
Imports CynoDor.Contracts.Gis

Namespace Gis.MapInfo
    Partial Public Class Application
        Inherits BaseApplicationGis

        Private Class WindowsInfo
            Inherits BaseApplicationGis.BaseWindowsInfo

            Private ReadOnly Property MiAppGis As Application
                Get
                    Return _MIAppGis
                End Get
            End Property

            Public Sub New(ByVal gisApp As Application)
                _MIAppGis = gisApp
            End Sub

            <Obsolete()>
            Public Overrides ReadOnly Property FrontMapWindowId As Integer
                Get
                    Throw New System.NotImplementedException("FrontMapWindowID")
                End Get
            End Property

            <Obsolete()>
            Public Overrides ReadOnly Property FrontMapWindowName As String
                Get
                    Throw New System.NotImplementedException("FrontMapWindowName")
                End Get
            End Property

            Public Overrides ReadOnly Property Count As Integer
                Get
                    ' The evaluated string is converted implicitly to Integer. A non-numeric
                    ' result throws InvalidCastException.
                    Return MiAppGis.MiEval("NumWindows()", False)
                End Get
            End Property

            Public Overrides Sub SetMapCenter(x As String, y As String, zoom As Integer, unit As String)
                ' x and y are inserted as given, so they must already be in MapBasic number
                ' format. Only the unit is quoted. With no Window clause, MapBasic applies the
                ' statement to its current map.
                MiAppGis.MiDo(String.Format("Set Map Center({0}, {1}) Zoom {2} Units {3}", x, y, zoom, MiAppGis.HandleQuotes(unit)))
            End Sub
        End Class
    End Class
End Namespace
