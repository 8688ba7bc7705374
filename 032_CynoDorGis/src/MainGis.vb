' Holds the GIS application and data behind IGisMain. The application is fixed at construction,
' while the data can be passed in or set later.
Imports CynoDor.Contracts.Gis

Public Class MainGis
    Implements IGisMain

    Public ReadOnly Property GisApplication As IGisApplication Implements IGisMain.GisApplication
    Public Property GisData As IGisData Implements IGisMain.GisData

    Public Sub New(gisData As IGisData, gisApplication As IGisApplication)
        ' Chaining lets both constructors set the read-only application in one place before the
        ' data is assigned.
        Me.New(gisApplication)
        Me.GisData = gisData
    End Sub

    Public Sub New(gisApplication As IGisApplication)
        Me.GisApplication = gisApplication
    End Sub

End Class
