' Flat, settable application-wide settings with no methods: id, name and version, icon and help
' files, plug-in name, start macro, history table options and several feature switches.
Option Explicit On
Option Strict On

Namespace Developer
    <CLSCompliant(True)>
    Public Interface IGcfFApplicationInfo

#Region "Properties"
        Property Id() As Long

        Property Name() As String

        ''' <summary>
        ''' Double, so versions compare as numbers: 1.10 is read as 1.1 and sorts below 1.2.
        ''' </summary>
        Property Version() As Double

        Property Icon() As String

        Property HelpFile() As String

        Property CopyRight() As String

        Property Company() As String

        Property PlugIn() As String

        Property NoStartUpdate() As Boolean

        Property ShowControlId() As Boolean

        Property KarteiDirektButton() As Boolean

        Property CopyNewObject() As Boolean

        Property ObjektgestaltungKartei() As Boolean

        Property Objektgestaltung() As Boolean

        Property KeineBemInLegende() As Boolean

        Property HistorieTabelle() As String

        Property HistorieManuell() As Boolean

        Property HistorieBearbeiterSpalten() As String

        Property Projektverwaltung() As String

        Property MultiUserMapEdit() As Boolean

        Property StartMakro() As String
#End Region

    End Interface
End Namespace
