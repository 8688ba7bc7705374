' Wraps one application configuration DataRow and exposes each column as a typed property for the
' IGcfFApplicationInfo contract. Getters read through the base helpers GetLongValue and
' GetBooleanValue or the GetTrimmedRecValueS row extension. Setters write back into the same row,
' so changes stay in that DataRow until whoever owns its table saves it. The column name in each
' getter and setter must stay paired, or a value would be read from one column and written to
' another.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data

Namespace Developer
    Public Class GcfApplicationInfo
        Inherits GcfInfo
        Implements IGcfFApplicationInfo


        ''' <summary>
        ''' Declared Friend, so only code in this assembly can wrap a row. The row is passed
        ''' straight to GcfInfo, which keeps it as _row.
        ''' </summary>
        Friend Sub New(ByRef cfgRow As DataRow)
            MyBase.New(cfgRow)
        End Sub

        Public Property Id As Long Implements IGcfFApplicationInfo.Id
            Get
                ' Read through GetLongValue, while the setter stores the Long directly into the ID
                ' column.
                Return GetLongValue("ID")
            End Get
            Set(ByVal Value As Long)
                _row("ID") = Value
            End Set
        End Property

        Public Property Name() As String Implements IGcfFApplicationInfo.Name
            Get
                Return _row.GetTrimmedRecValueS("Name")
            End Get
            Set(ByVal Value As String)
                _row("Name") = Value
            End Set
        End Property

        Public Property Version() As Double Implements IGcfFApplicationInfo.Version
            Get
                ' The trimmed text is turned into a Double by Visual Basic's implicit conversion,
                ' so a value that cannot be parsed as a number fails when it is read, not when it
                ' is stored.
                Return _row.GetTrimmedRecValueS("Version")
            End Get
            Set(ByVal Value As Double)
                _row("Version") = Value
            End Set
        End Property

        Public Property Icon() As String Implements IGcfFApplicationInfo.Icon
            Get
                Return _row.GetTrimmedRecValueS("Icon")
            End Get
            Set(ByVal Value As String)
                _row("Icon") = Value
            End Set
        End Property

        Public Property HelpFile() As String Implements IGcfFApplicationInfo.HelpFile
            Get
                Return _row.GetTrimmedRecValueS("HelpFile")
            End Get
            Set(ByVal Value As String)
                _row("HelpFile") = Value
            End Set
        End Property

        Public Property CopyRight() As String Implements IGcfFApplicationInfo.CopyRight
            Get
                Return _row.GetTrimmedRecValueS("Copyright")
            End Get
            Set(ByVal Value As String)
                _row("Copyright") = Value
            End Set
        End Property

        Public Property Company() As String Implements IGcfFApplicationInfo.Company
            Get
                Return _row.GetTrimmedRecValueS("Company")
            End Get
            Set(ByVal Value As String)
                _row("Company") = Value
            End Set
        End Property

        Public Property PlugIn() As String Implements IGcfFApplicationInfo.PlugIn
            Get
                Return _row.GetTrimmedRecValueS("PlugIn")
            End Get
            Set(ByVal Value As String)
                _row("PlugIn") = Value
            End Set
        End Property

        Public Property NoStartUpdate() As Boolean Implements IGcfFApplicationInfo.NoStartUpdate
            Get
                ' The Boolean flags from here on all read through GetBooleanValue and store the
                ' raw Boolean back into their column.
                Return GetBooleanValue("NoStartUpdate")
            End Get
            Set(ByVal Value As Boolean)
                _row("NoStartUpdate") = Value
            End Set
        End Property

        Public Property ShowControlId As Boolean Implements IGcfFApplicationInfo.ShowControlId
            Get
                ' The column name "ShowControlID" differs in case from the property name, and the
                ' getter and setter use the same spelling.
                Return GetBooleanValue("ShowControlID")
            End Get
            Set(value As Boolean)
                _row("ShowControlID") = value
            End Set
        End Property

        Public Property KarteiDirektButton() As Boolean Implements IGcfFApplicationInfo.KarteiDirektButton
            Get
                Return GetBooleanValue("KarteiDirektButton")
            End Get
            Set(ByVal Value As Boolean)
                _row("KarteiDirektButton") = Value
            End Set
        End Property

        Public Property CopyNewObject() As Boolean Implements IGcfFApplicationInfo.CopyNewObject
            Get
                Return GetBooleanValue("CopyNewObject")
            End Get
            Set(ByVal Value As Boolean)
                _row("CopyNewObject") = Value
            End Set
        End Property

        Public Property ObjektgestaltungKartei() As Boolean Implements IGcfFApplicationInfo.ObjektgestaltungKartei
            Get
                Return GetBooleanValue("ObjektgestaltungKartei")
            End Get
            Set(ByVal Value As Boolean)
                _row("ObjektgestaltungKartei") = Value
            End Set
        End Property

        Public Property Objektgestaltung() As Boolean Implements IGcfFApplicationInfo.Objektgestaltung
            Get
                Return GetBooleanValue("Objektgestaltung")
            End Get
            Set(ByVal Value As Boolean)
                _row("Objektgestaltung") = Value
            End Set
        End Property

        Public Property KeineBemInLegende() As Boolean Implements IGcfFApplicationInfo.KeineBemInLegende
            Get
                Return GetBooleanValue("KeineBemInLegende")
            End Get
            Set(ByVal Value As Boolean)
                _row("KeineBemInLegende") = Value
            End Set
        End Property

        Public Property HistorieTabelle() As String Implements IGcfFApplicationInfo.HistorieTabelle
            Get
                Return _row.GetTrimmedRecValueS("HistorieTabelle")
            End Get
            Set(value As String)
                ' Unlike the other setters in this class, this one goes through the UpdateColumn
                ' extension instead of the DataRow indexer.
                _row.UpdateColumn("HistorieTabelle", value)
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
                ' Text read from this column is trimmed by GetTrimmedRecValueS, and the setter
                ' stores the value exactly as given.
                Return _row.GetTrimmedRecValueS("HistorieBearbeiterSpalten")
            End Get
            Set(value As String)
                _row("HistorieBearbeiterSpalten") = value
            End Set
        End Property

        Public Property Projektverwaltung As String Implements IGcfFApplicationInfo.Projektverwaltung
            Get
                Return _row.GetTrimmedRecValueS("Projektverwaltung")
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
                ' Read as trimmed text, like the other String properties, and stored back
                ' unchanged.
                Return _row.GetTrimmedRecValueS("StartMakro")
            End Get
            Set(value As String)
                _row("StartMakro") = value
            End Set
        End Property

    End Class
End Namespace
