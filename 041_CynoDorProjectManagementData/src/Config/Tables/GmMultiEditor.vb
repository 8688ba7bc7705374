' Defines the schema of a DataTable named gmMultieditor with fifteen columns of text, integer and
' boolean settings. Unlike the sibling tables, it has no typed row class and no row factory
' override, so rows are plain DataRow objects accessed through the Col constants.
Namespace Config.Tables

    ''' <summary>
    ''' Multieditor
    ''' </summary>
    Public Class GmMultiEditor
        Inherits System.Data.DataTable

        Public Const Name$ = "gmMultieditor"
        Public Const ColBezug$ = "Bezug"
        Public Const ColBezugSpalte$ = "Bezug_Spalte"
        Public Const ColZiel$ = "Ziel"
        Public Const ColZielSpalte$ = "Ziel_Spalte"
        Public Const ColX$ = "x"
        Public Const ColY$ = "y"
        Public Const ColSpalte$ = "Spalte"
        Public Const ColInfo$ = "Info"
        Public Const ColKarteityp$ = "KarteiTyp"
        Public Const ColSpalten$ = "Spalten"
        ''' <summary>
        ''' These column names contain umlauts, so lookups must spell ü and ö exactly as written
        ''' here.
        ''' </summary>
        Public Const ColAutomenue$ = "Automenü"
        Public Const ColAutozeilenhoehe$ = "AutoZeilenhöhe"
        Public Const ColSpaltenverbinden$ = "SpaltenVerbinden"
        Public Const ColMinzoom$ = "MinZoom"
        Public Const ColSuchspalten$ = "Suchspalten"

        ''' <summary>
        ''' Only sets the table name and adds the columns. No default values are given, so every
        ''' non-string cell of a new row is DBNull until set.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' Bezug, Ziel and their Spalte columns are capped at 30 characters, narrower than the
            ' 50 used for most names in the sibling tables.
            Columns.Add(New DataColumn(ColBezug, GetType(String)) With {.MaxLength = 30})
            Columns.Add(New DataColumn(ColBezugSpalte, GetType(String)) With {.MaxLength = 30})
            Columns.Add(New DataColumn(ColZiel, GetType(String)) With {.MaxLength = 30})
            Columns.Add(New DataColumn(ColZielSpalte, GetType(String)) With {.MaxLength = 30})
            ' x and y are Integer columns with no default, so they stay DBNull until assigned.
            Columns.Add(New DataColumn(ColX, GetType(Integer)))
            Columns.Add(New DataColumn(ColY, GetType(Integer)))
            ' The Caption is the text Spalte, the name of this column, so it is told apart
            ' from the separate Suchspalten column in displays that show captions.
            Columns.Add(New DataColumn(ColSpalte, GetType(String)) With {.MaxLength = 50, .Caption = ColSpalte})
            Columns.Add(New DataColumn(ColInfo, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColKarteityp, GetType(Integer)))
            Columns.Add(New DataColumn(ColSpalten, GetType(Integer)))
            Columns.Add(New DataColumn(ColAutomenue, GetType(Boolean)))
            Columns.Add(New DataColumn(ColAutozeilenhoehe, GetType(Boolean)))
            ' SpaltenVerbinden is a String column, although its neighbours Automenü and
            ' AutoZeilenhöhe are Boolean.
            Columns.Add(New DataColumn(ColSpaltenverbinden, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColMinzoom, GetType(Integer)))
            Columns.Add(New DataColumn(ColSuchspalten, GetType(String)) With {.MaxLength = 100})
        End Sub

    End Class

End Namespace
