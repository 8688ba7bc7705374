' Presents configuration rows as typed properties: GcfApplicationInfo maps one application row
' onto IGcfFApplicationInfo, and GcfMetaRelationenInfo maps a row of table, key and value text.
' Both classes pass their DataRow to the GcfInfo base. The base's GetLongValue, GetStringValue and
' GetBooleanValue helpers serve every getter, while each setter writes its column back into the
' same row. Nothing here saves to a database, so changes stay in the DataRow until other code
' persists its table. Each property is bound to a fixed column name, so the row's table has to
' contain those columns for the setters to work.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data

Namespace Config
''' <summary>
''' Wrapper class for a data row of table CynoDor_Applications
''' </summary>
Public Class GcfApplicationInfo
  Inherits GcfInfo
  Implements IGcfFApplicationInfo

  ''' <summary>
  ''' Hands the row to GcfInfo's constructor. Every property below then reads and writes the base's
  ''' _row, so edits land directly in that DataRow and its table.
  ''' </summary>
  Public Sub New(ByRef cfgRow As DataRow)
    MyBase.New(cfgRow)
  End Sub

  Public Property Id As Long Implements IGcfFApplicationInfo.Id
    Get
      Return GetLongValue("ID")
    End Get
    Set(value As Long)
      ' Indexer assignment on a DataRow throws ArgumentException when the table has no column of
      ' that name, and the same holds for every direct _row(...) setter in this class.
      _row("ID") = value
    End Set
  End Property

  Public Property Name As String Implements IGcfFApplicationInfo.Name
    Get
      Return GetStringValue("Name", True)
    End Get
    Set(value As String)
      _row("Name") = value
    End Set
  End Property

  Public Property Version As Double Implements IGcfFApplicationInfo.Version
    Get
      ' The column is read as text and turned into a Double by CDbl, which follows the current
      ' culture's number format. Text that is not a number makes this getter throw
      ' InvalidCastException, while the setter stores the Double itself.
      Return CDbl(GetStringValue("Version", True))
    End Get
    Set(value As Double)
      _row("Version") = value
    End Set
  End Property

  Public Property Icon As String Implements IGcfFApplicationInfo.Icon
    Get
      Return GetStringValue("Icon", True)
    End Get
    Set(value As String)
      _row("Icon") = value
    End Set
  End Property

  Public Property HelpFile As String Implements IGcfFApplicationInfo.HelpFile
    Get
      Return GetStringValue("HelpFile", True)
    End Get
    Set(value As String)
      _row("HelpFile") = value
    End Set
  End Property

  Public Property CopyRight As String Implements IGcfFApplicationInfo.CopyRight
    Get
      Return GetStringValue("Copyright", True)
    End Get
    Set(value As String)
      _row("Copyright") = value
    End Set
  End Property

  Public Property Company As String Implements IGcfFApplicationInfo.Company
    Get
      Return GetStringValue("Company", True)
    End Get
    Set(value As String)
      _row("Company") = value
    End Set
  End Property

  Public Property PlugIn As String Implements IGcfFApplicationInfo.PlugIn
    Get
      Return GetStringValue("PlugIn", True)
    End Get
    Set(value As String)
      _row("PlugIn") = value
    End Set
  End Property

  Public Property NoStartUpdate As Boolean Implements IGcfFApplicationInfo.NoStartUpdate
    Get
      Return GetBooleanValue("NoStartUpdate")
    End Get
    Set(value As Boolean)
      _row("NoStartUpdate") = value
    End Set
  End Property

  Public Property ShowControlId As Boolean Implements IGcfFApplicationInfo.ShowControlId
    Get
      Return GetBooleanValue("ShowControlID")
    End Get
    Set(value As Boolean)
      _row("ShowControlID") = value
    End Set
  End Property

  Public Property KarteiDirektButton As Boolean Implements IGcfFApplicationInfo.KarteiDirektButton
    Get
      Return GetBooleanValue("KarteiDirektButton")
    End Get
    Set(value As Boolean)
      _row("KarteiDirektButton") = value
    End Set
  End Property

  Public Property CopyNewObject As Boolean Implements IGcfFApplicationInfo.CopyNewObject
    Get
      Return GetBooleanValue("CopyNewObject")
    End Get
    Set(value As Boolean)
      _row("CopyNewObject") = value
    End Set
  End Property

  Public Property ObjektgestaltungKartei As Boolean Implements IGcfFApplicationInfo.ObjektgestaltungKartei
    Get
      Return GetBooleanValue("ObjektgestaltungKartei")
    End Get
    Set(value As Boolean)
      _row("ObjektgestaltungKartei") = value
    End Set
  End Property

  Public Property Objektgestaltung As Boolean Implements IGcfFApplicationInfo.Objektgestaltung
    Get
      Return GetBooleanValue("Objektgestaltung")
    End Get
    Set(value As Boolean)
      _row("Objektgestaltung") = value
    End Set
  End Property

  Public Property KeineBemInLegende As Boolean Implements IGcfFApplicationInfo.KeineBemInLegende
    Get
      Return GetBooleanValue("KeineBemInLegende")
    End Get
    Set(value As Boolean)
      _row("KeineBemInLegende") = value
    End Set
  End Property

  Public Property HistorieTabelle As String Implements IGcfFApplicationInfo.HistorieTabelle
    Get
      Return GetStringValue("HistorieTabelle", True)
    End Get
    Set(value As String)
      ' Unlike most setters in this class, this one goes through DataTools.UpdateColumn rather
      ' than assigning _row directly, as do the three setters of GcfMetaRelationenInfo.
      DataTools.UpdateColumn(_row, "HistorieTabelle", value)
    End Set
  End Property
  Public Property HistorieManuell As Boolean Implements IGcfFApplicationInfo.HistorieManuell
    Get
      Return GetBooleanValue("HistorieManuell")
    End Get
    Set(value As Boolean)
      _row("HistorieManuell") = value
    End Set
  End Property

  Public Property HistorieBearbeiterSpalten As String Implements IGcfFApplicationInfo.HistorieBearbeiterSpalten
    Get
      Return GetStringValue("HistorieBearbeiterSpalten", True)
    End Get
    Set(value As String)
      _row("HistorieBearbeiterSpalten") = value
    End Set
  End Property

  Public Property Projektverwaltung As String Implements IGcfFApplicationInfo.Projektverwaltung
    Get
      Return GetStringValue("Projektverwaltung", True)
    End Get
    Set(value As String)
      _row("Projektverwaltung") = value
    End Set
  End Property

  Public Property MultiUserMapEdit As Boolean Implements IGcfFApplicationInfo.MultiUserMapEdit
    Get
      Return GetBooleanValue("MultiUserMapEdit")
    End Get
    Set(value As Boolean)
      _row("MultiUserMapEdit") = value
    End Set
  End Property

  Public Property StartMakro As String Implements IGcfFApplicationInfo.StartMakro
    Get
      Return GetStringValue("StartMakro", True)
    End Get
    Set(value As String)
      _row("StartMakro") = value
    End Set
  End Property

End Class

''' <summary>
''' Wraps one configuration row as three text properties, Table, Key and Value, and declares two
''' nested enums. Unlike GcfApplicationInfo, it implements no interface.
''' </summary>
Public Class GcfMetaRelationenInfo
  Inherits GcfInfo
  ''' <summary>
  ''' Members carry explicit numbers and 2 is unassigned, so an integer 2 cast to Keys has no named
  ''' member. Integer conversions depend on these numbers, not on the names.
  ''' </summary>
  Public Enum Keys
    PrimaryKey = 0
    MinZoom = 1
    SyncType = 3
    Synchronisation = 4
    Temporary = 5
    Hide = 6
      ' Names the record card (025, the newer Developer generation) uses
      Dateiablagepfad = 7
      Hauptprimärschlüssel = 8
      IsKeyColumn = 9
  End Enum

  ''' <summary>
  ''' There are no explicit numbers, so Lookup is 0, NoSync 1 and ImportOnly 2, stored as Byte.
  ''' Reordering the members changes their values.
  ''' </summary>
  Public Enum ValueSyncType As Byte
    Lookup
    NoSync
    ImportOnly
  End Enum

  Public Sub New(ByRef cfgRow As DataRow)
    MyBase.New(cfgRow)
  End Sub

  Public Property Table As String
    Get
      Return GetStringValue("Table", True)
    End Get
    Set(value As String)
      DataTools.UpdateColumn(_row, "Table", value)
    End Set
  End Property

  Public Property Key As String
    Get
      Return GetStringValue("Key", True)
    End Get
    Set(value As String)
      DataTools.UpdateColumn(_row, "Key", value)
    End Set
  End Property
  Public Property Value As String
    Get
      Return GetStringValue("Value", True)
    End Get
    Set(value As String)
      DataTools.UpdateColumn(_row, "Value", value)
    End Set
  End Property

End Class

End Namespace
