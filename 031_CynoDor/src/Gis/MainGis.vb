' Pairs a GIS application with optional GIS data behind IGisMain. The two-argument constructor
' chains to the one-argument one, so GisApplication is set first and then GisData.
Imports CynoDor.Contracts.Gis

Namespace Gis
Public Class MainGis
    Implements CynoDor.Contracts.Gis.IGisMain

  Public Sub New(gisData As IGisData, gisApplication As IGisApplication)
    Me.New(gisApplication)
    Me.GisData = gisData
  End Sub


  Public Sub New(gisApplication As IGisApplication)
    Me.GisApplication = gisApplication

  End Sub

  Public ReadOnly Property GisApplication As IGisApplication Implements IGisMain.GisApplication
  Public Property GisData As IGisData Implements IGisMain.GisData
End Class
End Namespace
