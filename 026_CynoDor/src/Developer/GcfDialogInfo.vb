' Exposes one dialog-configuration DataRow as typed properties. Most setters go through
' DataTools.UpdateColumn, while SpaltenAbstand and Docking assign the cell directly. The
' Ueberschrift text is parsed into Column objects by the shared GetColListFromString, which
' GcfControlInfo.GetColumns also uses with a comma separator. ColList caches that parsed result.
' The Report cell is a semicolon list of NAME=value entries, read the same way as the Funktion
' list of a control.
Imports System.Data
Imports System.Xml.Linq
Imports CynoDor.Data
Imports G = CynoDor.Developer

Namespace Developer
''' <summary>
''' Kapselt den Zugriff auf Dialog-Konfigurations-Daten
''' </summary>
Public Class GcfDialogInfo : Inherits GcfInfo
    Implements Contracts.Developer.IGcfDialogInfo

    ''' <summary>
    ''' The base class keeps a reference to this row, so every write lands in the caller's
    ''' DataTable.
    ''' </summary>
    Friend Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub
#Region "Public Properties"
    Public Property Id As Long
        Get
            Return GetLongValue("ID")
        End Get
        Set(value As Long)
            DataTools.UpdateColumn(_row, "ID", value)
        End Set
    End Property
    Public Property Titel As String Implements Contracts.Developer.IGcfDialogInfo.Titel
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Titel")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Titel", Value)
        End Set
    End Property
    Public Property Tabelle As String Implements Contracts.Developer.IGcfDialogInfo.Tabelle
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Tabelle")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Tabelle", Value)
        End Set
    End Property
    Public Property ZeilenAbstand As Byte Implements Contracts.Developer.IGcfDialogInfo.ZeilenAbstand
        Get
            Return GetByteValue("ZeilenAbstand")
        End Get
        Set(Value As Byte)
            DataTools.UpdateColumn(_row, "ZeilenAbstand", Value)
        End Set
    End Property
    ''' <summary>
    ''' Derived from the stored ZeilenAbstand: divided by 1.6 and rounded with Math.Round, which
    ''' rounds halves to even. A stored 16 gives 10, 24 gives 15, and 20 gives 12.5, which becomes
    ''' 12.
    ''' </summary>
    Public ReadOnly Property ZeilenAbstandOriginal As Byte Implements Contracts.Developer.IGcfDialogInfo.ZeilenAbstandOriginal
        Get
            ZeilenAbstandOriginal = GetByteValue("ZeilenAbstand")
            ZeilenAbstandOriginal = Math.Round(ZeilenAbstandOriginal / 1.6)
            Return ZeilenAbstandOriginal
        End Get
    End Property
    ''' <summary>
    ''' Unlike most setters here, this one and the Docking setter assign the cell directly instead
    ''' of calling DataTools.UpdateColumn.
    ''' </summary>
    Public Property SpaltenAbstand As Byte Implements Contracts.Developer.IGcfDialogInfo.SpaltenAbstand
        Get
            Return GetByteValue("SpaltenAbstand")
        End Get
        Set(Value As Byte)
            _row.Item("SpaltenAbstand") = Value
        End Set
    End Property
    Public Property LfdNrUeberschrift As Boolean Implements Contracts.Developer.IGcfDialogInfo.LfdNrUeberschrift
        Get
            Return GetBooleanValue("LfdNrUeberschrift")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "LfdNrUeberschrift", Value)
        End Set
    End Property
    Public Property Ueberschrift As String Implements Contracts.Developer.IGcfDialogInfo.Ueberschrift
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Ueberschrift")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Ueberschrift", Value)
        End Set
    End Property
    Public Property NurLesen As Boolean Implements Contracts.Developer.IGcfDialogInfo.NurLesen
        Get
            Return GetBooleanValue("NurLesen")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "NurLesen", Value)
        End Set
    End Property
    Public Property HauptDialog As Boolean Implements Contracts.Developer.IGcfDialogInfo.HauptDialog
        Get
            Return GetBooleanValue("HauptDialog")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "HauptDialog", Value)
        End Set
    End Property
    Public Property Style As String Implements Contracts.Developer.IGcfDialogInfo.Style
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Style")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Style", Value)
        End Set
    End Property
    ''' <summary>
    ''' The byte read from the cell is converted implicitly to DockingType, and a DBNull cell reads
    ''' as 0.
    ''' </summary>
    Public Property Docking As Contracts.Developer.IGcfDialogInfo.DockingType Implements Contracts.Developer.IGcfDialogInfo.Docking
        Get
            Return GetByteValue("Docking")
        End Get
        Set(Value As Contracts.Developer.IGcfDialogInfo.DockingType)
            _row.Item("Docking") = value
        End Set
    End Property
    Public Property Schluesselspalte As String Implements Contracts.Developer.IGcfDialogInfo.Schluesselspalte
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Schluesselspalte")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Schluesselspalte", Value)
        End Set
    End Property
    Public Property Grafiktabelle As String Implements Contracts.Developer.IGcfDialogInfo.Grafiktabelle
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Grafiktabelle")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Grafiktabelle", Value)
        End Set
    End Property
    Public Property NoDialogOpenUpdate As Boolean Implements Contracts.Developer.IGcfDialogInfo.NoDialogOpenUpdate
        Get
            Return GetBooleanValue("NoDialogOpenUpdate")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "NoDialogOpenUpdate", Value)
        End Set
    End Property
    Public Property AutoStyleSpalte As String Implements Contracts.Developer.IGcfDialogInfo.AutoStyleSpalte
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "AutoStyleSpalte")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "AutoStyleSpalte", Value)
        End Set
    End Property

    Public Property HasReport As Boolean Implements Contracts.Developer.IGcfDialogInfo.HasReport
        Get
            Return GetBooleanValue("HasReport")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "HasReport", Value)
        End Set
    End Property

    Public Property Deletable As Boolean Implements Contracts.Developer.IGcfDialogInfo.Deletable
        Get
            Return GetBooleanValue("Deletable")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "Deletable", Value)
        End Set
    End Property

    Public Property HelpId As Integer
        Get
            Return GetIntegerValue("HelpID")
        End Get
        Set(Value As Integer)
            DataTools.UpdateColumn(_row, "HelpID", Value)
        End Set
    End Property
    Public Property MinZoom As Long Implements Contracts.Developer.IGcfDialogInfo.MinZoom
        Get
            Return GetLongValue("MinZoom")
        End Get
        Set(Value As Long)
            DataTools.UpdateColumn(_row, "MinZoom", Value)
        End Set
    End Property
    Public Property Sizable As Boolean Implements Contracts.Developer.IGcfDialogInfo.Sizable
        Get
            Return GetBooleanValue("Sizable")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "Sizable", Value)
        End Set
    End Property

    Public Property UeberschriftImmer As Boolean Implements Contracts.Developer.IGcfDialogInfo.UeberschriftImmer
        Get
            Return GetBooleanValue("UeberschriftImmer")
        End Get
        Set(Value As Boolean)
            DataTools.UpdateColumn(_row, "UeberschriftImmer", Value)
        End Set
    End Property

    Public Property Condition As String Implements Contracts.Developer.IGcfDialogInfo.Condition
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Condition")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Condition", Value)
        End Set
    End Property

    Public Property Report As String Implements Contracts.Developer.IGcfDialogInfo.Report
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Report")
        End Get
        Set(Value As String)
            DataTools.UpdateColumn(_row, "Report", Value)
        End Set
    End Property
    ''' <summary>
    ''' Cache for ColList, filled on the first read and never refreshed, so a later change to
    ''' Ueberschrift is not reflected in it.
    ''' </summary>
    Private _colList As List(Of Column)
    Public ReadOnly Property ColList As List(Of Column)
        Get
            ' Parses Ueberschrift with ';' as the separator. When Ueberschrift is empty the parser
            ' returns Nothing, so the cache gets no list.
            If _colList.IsNull Then _colList = GetColListFromString(Ueberschrift, ";"c)
            Return _colList
        End Get
    End Property

    ''' <summary>
    ''' Splits colString into items. An item starting with a double quote is not a column itself:
    ''' its text, with quotes trimmed, becomes the alias of the next column item. For example,
    ''' Name;"Kunde";Nr{0000} gives Name with no alias (reading its alias gives "Name") and Nr with
    ''' format "{0000}" and alias "Kunde".
    ''' </summary>
    Public Shared Function GetColListFromString(colString As String, separator As Char) As List(Of Column)
        'Spaltenaufbau ist z.B.: NAME (innerhalb der Tabelle)
        '   alleinstehender Name; Name{#####}; Name{Format};
        'Hinzufügen eines Alias: "Dies ist ein Alias"
        '   Fahrzeugfabrikat; "Hersteller"{#####} (Alias, Format)
        '   {#####} ist kein alias (nur Format)
        Dim colList As New List(Of Column)
        Dim currentAlias As String = ""

        ' Empty input returns Nothing, not an empty list, so callers must handle both.
        If colString.IsEmpty() Then Return Nothing

        For Each itm As String In colString.Split(separator)
            ' Only a leading quote marks an alias, so an item like  "X" with a space before the
            ' quote is read as a column name.
            If Not itm.StartsWithIC("""") Then
                Dim Column As New Column()
                If itm.Contains("{") Then
                    ' Everything from the first '{' onward, brace included, becomes Format, and
                    ' the text before it is trimmed to form the Name. An item without a brace
                    ' keeps its name untrimmed.
                    Dim i As Integer = itm.IndexOf("{")
                    Column.Name = itm.Remove(i).Trim
                    Column.Format = itm.Substring(i)
                Else
                    Column.Name = itm
                    Column.Format = ""
                End If
                ' The pending alias applies to exactly one column and is cleared afterwards. An
                ' alias that no column follows is dropped.
                Column.Alias = currentAlias
                currentAlias = ""
                colList.Add(Column)
            Else
                ' Trim removes quote characters only at the two ends, so a quote followed by more
                ' text stays part of the alias.
                currentAlias = itm.Trim(""""c)
            End If
        Next
        Return colList
    End Function

#Region "Report"

    ''' <summary>
    ''' Works like FunktionList in GcfControlInfo, but on the Report cell: semicolons inside entries
    ''' are removed on write, and an empty cell reads as one empty entry.
    ''' </summary>
    Friend Property ReportList As String()
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Report").Split(";"c)
        End Get
        Set(Value As String())
            Dim list As String = ""

            For Each s In Value
                list &= ";" & s.Replace(";", "")
            Next
            If list <> "" Then list = list.Remove(0, 1)
            _row.Item("Report") = list
        End Set
    End Property

    ''' <summary>
    ''' Matches the first trimmed entry that begins with the upper-cased item name followed by '='.
    ''' It returns the rest of that entry trimmed, or "" when no entry matches.
    ''' </summary>
    Public Function GetReportItemValue(itemName As Contracts.Developer.IGcfDialogInfo.ReportItemType) As String Implements Contracts.Developer.IGcfDialogInfo.GetReportItemValue
        Dim reportItems As String() = ReportList
        Dim searchText As String = String.Concat(itemName.ToString.ToUpper, "=")
        Dim searchlen As Integer = itemName.ToString.Length + 1

        For Each reportItem In reportItems
            ' An entry that is just "NAME=" is not longer than the search text, so it is skipped
            ' and reads as "".
            If reportItem.Trim.Length > searchlen Then
                If reportItem.Trim.Substring(0, searchlen).IsEqual(searchText) Then
                    Return reportItem.Trim.Substring(searchlen).Trim
                End If
            End If
        Next
        Return ""
    End Function

#End Region


#End Region

#Region "Spaltendetails"

    ''' <summary>
    ''' One parsed column: Name is the column in the table, Format is the brace part with its
    ''' braces, and Alias is the display name.
    ''' </summary>
    Public Class Column
        Public Property Name As String
        Public Property Format As String
        Private _alias As String
        Public Property [Alias] As String
            Get
                ' When no alias was set, the getter returns Name, so callers always get a display
                ' text for the column.
                Return If(_alias.IsNotEmpty, _alias, Name)
            End Get
            Set(value As String)
                _alias = value
            End Set
        End Property
        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

#End Region

End Class

End Namespace
