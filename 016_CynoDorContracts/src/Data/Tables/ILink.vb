Imports System.ComponentModel

Namespace Data.Tables
  <CLSCompliant(True)>
  Public Interface ILink
    Class LinkInfo
      Public Id As Integer
      Public VonTab As String
      Public VonTabKey As String
      Public NachTab As String
      Public NachTabKey As String
      Public Verbindung As LinkVerbindung
      Public LinkTyp As String
      Public KeineLoeschWeitergabe As Boolean

      ''' <summary>
      ''' Every kind other than Join, Base and Multijoin counts as spatial. A newly added enum
      ''' member is therefore spatial unless it is also excluded here.
      ''' </summary>
      ReadOnly Property IsSpatial As Boolean
        Get
          Return Verbindung <> Contracts.Data.Tables.ILink.LinkVerbindung.Join _
                AndAlso Verbindung <> Contracts.Data.Tables.ILink.LinkVerbindung.Base _
                AndAlso Verbindung <> Contracts.Data.Tables.ILink.LinkVerbindung.Multijoin
        End Get
      End Property

      ''' <summary>
      ''' Every field is an Integer, String, Boolean or enum, so the copy shares no mutable state
      ''' with the original. A new field must be added here too.
      ''' </summary>
      Public Function Clone() As LinkInfo
        Return New LinkInfo() With {
        .Id = Id,
          .VonTab = VonTab,
          .VonTabKey = VonTabKey,
          .NachTab = NachTab,
          .NachTabKey = NachTabKey,
          .Verbindung = Verbindung,
          .LinkTyp = Me.LinkTyp,
          .KeineLoeschWeitergabe = KeineLoeschWeitergabe
        }
      End Function

    End Class
    ''' <summary>
    ''' The numbers are explicit, so reordering members keeps each value. The Description text is
    ''' display text, not a value.
    ''' </summary>
    Enum LinkVerbindung
      ' The link kinds of the developer configuration's Link table as 041 Config.Tables.GcfLink parses them by name
      ÜberTab = 15
      VerbindungÜber = 16
      ExterneVerknüpfung = 17
      Verknüpfungsverweis = 18
      Rating = 19
      List = 20
      Einzellink = 21
      <Description("=")>
      Join = 0
      <Description("Mehrfachverküpfung")>
      Multijoin = 1
      <Description("berührt/überlappt")>
      Intersects = 2
      <Description("enthält")>
      Contains = 3
      <Description("ist innerhalb")>
      Within = 4
      <Description("CENTROIDWITHIN")>
      CentroidWithin = 5
      <Description("CONTAINSCENTROID")>
      ContainsCentroid = 6
      <Description("Basisverknüpfung")>
      Base = 7
      <Description("überlappt")>
      Overlaps = 8
        ' Link kinds the GIS layer (031/032) uses by these names (each its own query; the attribute link "=" is Join in each layer's own name)
        Tabellen_Verbindung = Join
        Tabellarisch = Join
        EqualValue = Join
        StrengGleich = 103
        Tabellen_Ueberlappung = 104
        Überlappen = 105
        Überlappen_oder_zu_Teil = 106
        SchnittN = 107
        SchnittS = 108
        SchnittX = 109
        KreuztNur = 110
        UeberschneidetAnteilAnAll = 111
        UeberschneidetAnteilAnAll1 = 112
        CONTAINSVerbindung = 113
        EnthaltenIn = 114
        WITHINVerbindung = 115
        Teilobjekt_von = 116
        EnthaltAnteilFlaeche = 117
        Sammelt_Teilobjekt = 118
        AlleDS = 119
        Auswahlhilfe = 120
        ObjectLink = 121
        [Nothing] = 122
      ' The link kinds of the developer configuration's Link table (039 Config.Tables.ConfigLink parses them by name).
      Auf = 9
      Interlink = 10
      Compound = 11
      BackCompound = 12
      Gemeinsam = 13
      Nachfahre = 14
        ' Names the record card (025, the newer Developer generation) uses
        Connection = 200
        Direkt = 201
        Metabeziehung = 202
        SetReadonly = 203
        Uebernehmen = 204
        Undefiniert = 205
        Vorwärts = 206
        eTab_0_n = 207
        eTab_1_n = 208
        ueber1Tabelle = 209
    End Enum
    ''' <summary>
    ''' Flags values combine bitwise. None (0) means no flag is set, and new members need distinct
    ''' powers of two.
    ''' </summary>
    <Flags>
    Enum LinkTyp
      None = 0
      NoPrimaryKeyUpdate = 1
        ' Names the record card (025, the newer Developer generation) uses
        Intervall = 2
    End Enum
  End Interface
End Namespace
