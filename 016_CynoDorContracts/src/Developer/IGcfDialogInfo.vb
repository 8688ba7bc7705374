' Describes one dialog: its title, table, row and column spacing, heading and read-only flags,
' docking mode, style, key column, report and zoom settings. ReportItemType keys the report
' settings that GetReportItemValue returns as strings, in the same way ItemNameEnum keys control
' settings in IGcfControlInfo.
Option Explicit On
Option Strict On

Namespace Developer
    <CLSCompliant(True)>
    Public Interface IGcfDialogInfo

#Region "Structures"
        ''' <summary>
        ''' Dockable and None are second names for Dock (0) and NoDocked (1); comparisons treat them
        ''' as equal, but turning a value back into its name may give either one.
        ''' </summary>
        Enum DockingType As Byte
            Dock = 0
            NoDocked = 1
            ' Names the record card (025, the newer Developer generation) uses
            Dockable = Dock
            None = NoDocked
        End Enum

        Enum ReportItemType As Byte
            Template = 0
            Dpi = 1
            Values = 2
            ' Names the record card (025, the newer Developer generation) uses (report entries, read by name)
            ReportFile = 3
            Version = 4
            ViewerUnload = 5
        End Enum
#End Region

#Region "Properties"
        Property Id() As Long

        Property Titel() As String

        Property Tabelle() As String

        Property ZeilenAbstand() As Byte

        ''' <summary>
        ''' Read-only, unlike the settable ZeilenAbstand beside it, so this interface offers no way
        ''' to change it; both are Byte, which limits them to 0 to 255.
        ''' </summary>
        ReadOnly Property ZeilenAbstandOriginal() As Byte

        Property SpaltenAbstand() As Byte

        Property LfdNrUeberschrift() As Boolean

        Property Ueberschrift() As String

        Property NurLesen() As Boolean

        Property HauptDialog() As Boolean

        Property Style() As String

        Property Docking() As DockingType

        Property Schluesselspalte() As String

        Property Grafiktabelle() As String

        Property NoDialogOpenUpdate() As Boolean

        Property AutoStyleSpalte() As String

        Property HasReport() As Boolean

        Property Deletable() As Boolean

        Property HelpId() As Integer

        Property MinZoom() As Long

        Property Sizable() As Boolean

        Property UeberschriftImmer() As Boolean

        Property Condition() As String

        Property Report() As String
#End Region

#Region "Methoden"
        Function GetReportItemValue(ByVal itemName As ReportItemType) As String
#End Region

    End Interface
End Namespace
