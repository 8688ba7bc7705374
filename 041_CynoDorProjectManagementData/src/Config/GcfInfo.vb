' Wraps configuration DataRows in typed objects: GcfInfo holds the row and converts cells to
' String, Long, Integer, Byte and Boolean, with a fixed result for null cells, and each subclass
' maps its properties onto named columns of that one row, so reads and writes go straight to it.
' Dialog and control records also pack several values into single text cells, as ';'-separated
' KEY=value entries or as column lists, which the helpers here split and rebuild. Link records
' resolve the opposite table or key of a two-table relation. Style records turn font and colour
' columns into a Font and a Color, built fresh on each read. The only value cached is the parsed
' dialog column list.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data
Imports CynoDor.Data.DataTools

Namespace Config
''' <summary>
''' Base for every row wrapper. It keeps nothing but the row reference, so two wrappers over the
''' same DataRow see each other's writes at once.
''' </summary>
Public MustInherit Class GcfInfo
    Friend ReadOnly _row As DataRow
    ''' <summary>
    ''' ByRef changes nothing here, because the constructor only stores the row and never reassigns
    ''' the parameter.
    ''' </summary>
    Friend Sub New(ByRef cfgRow As DataRow)
        _row = cfgRow
    End Sub

    ''' <summary>
    ''' A null cell gives an empty string, never Nothing. Other cells go through ConvertToString
    ''' with an empty fallback and are trimmed unless trimmed is False, so "  x " reads as "x" by
    ''' default.
    ''' </summary>
    Friend Function GetStringValue(columnName As String, Optional trimmed As Boolean = True) As String
        If _row.IsNull(columnName) Then Return ""
        Dim s As String = ObjectExtensions.ConvertToString(_row(columnName), "")
        If trimmed Then Return Trim(s)
        Return s
    End Function
    ''' <summary>
    ''' A null cell returns Nothing, which for Long is 0. A non-null cell goes through ConvertToLong
    ''' with -1 as its second argument. GetIntegerValue follows the same pattern.
    ''' </summary>
    Friend Function GetLongValue(columnName As String) As Long
        If _row.IsNull(columnName) Then Return Nothing
        Return ObjectExtensions.ConvertToLong(_row(columnName), -1)
    End Function
    Friend Function GetIntegerValue(columnName As String) As Integer
        If _row.IsNull(columnName) Then Return Nothing
        Return ObjectExtensions.ConvertToInt(_row(columnName), -1)
    End Function
    ''' <summary>
    ''' A null cell reads as 0, which is the same value the conversion is given as its second
    ''' argument.
    ''' </summary>
    Friend Function GetByteValue(columnName As String) As Byte
        If _row.IsNull(columnName) Then Return Nothing
        Return ObjectExtensions.ConvertToByte(_row(columnName), 0)
    End Function
    ''' <summary>
    ''' A null cell reads as False.
    ''' </summary>
    Friend Function GetBooleanValue(columnName As String) As Boolean
        If _row.IsNull(columnName) Then Return Nothing
        Return ObjectExtensions.ConvertToBoolean(_row(columnName), False)
    End Function

    ''' <summary>
    ''' DataRow.Delete removes a newly added row from its table, or marks an existing row Deleted
    ''' until AcceptChanges. The wrapper keeps its reference either way, so later property access
    ''' depends on that row state.
    ''' </summary>
    Friend Sub Delete()
        _row.Delete()
    End Sub
End Class

''' <summary>
''' Dialog record. Most setters write through UpdateColumn, while SpaltenAbstand and Docking assign
''' the cell directly.
''' </summary>
Public Class GcfDialogInfo
    Inherits GcfInfo
    Implements IGcfDialogInfo

    Public Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub

    Public Property Id As Long Implements IGcfDialogInfo.Id
        Get
            Return GetLongValue("ID")
        End Get
        Set(value As Long)
            UpdateColumn(_row, "ID", value)
        End Set
    End Property

    Public Property Titel As String Implements IGcfDialogInfo.Titel
        Get
            Return GetStringValue("Titel")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Titel", value)
        End Set
    End Property

    Public Property Tabelle As String Implements IGcfDialogInfo.Tabelle
        Get
            Return GetStringValue("Tabelle")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Tabelle", value)
        End Set
    End Property

    ''' <summary>
    ''' ZeilenAbstand vom Anwender in %
    ''' </summary>
    Public Property ZeilenAbstand As Byte Implements IGcfDialogInfo.ZeilenAbstand
        Get
            Return GetByteValue("ZeilenAbstand")
        End Get
        Set(value As Byte)
            UpdateColumn(_row, "ZeilenAbstand", value)
        End Set
    End Property

    Public ReadOnly Property ZeilenAbstandOriginal As Byte Implements IGcfDialogInfo.ZeilenAbstandOriginal
        Get
            ' The raw stored percentage is read here, not the ZeilenAbstand property, although the
            ' two give the same value.
            Dim z As Byte = GetByteValue("ZeilenAbstand")
            ' The division yields a Double, which is narrowed back to Byte with
            ' round-half-to-even. For example, 160 gives 100, 100 gives 62.5 and then 62, and 50
            ' gives 31. Even 255 only reaches 159, so the result always fits.
            z = z / 1.6
            Return z
        End Get
    End Property

    Public Property SpaltenAbstand As Byte Implements IGcfDialogInfo.SpaltenAbstand
        Get
            Return GetByteValue("SpaltenAbstand")
        End Get
        Set(value As Byte)
            _row("SpaltenAbstand") = value
        End Set
    End Property

    Public Property LfdNrUeberschrift As Boolean Implements IGcfDialogInfo.LfdNrUeberschrift
        Get
            Return GetBooleanValue("LfdNrUeberschrift")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "LfdNrUeberschrift", value)
        End Set
    End Property
    Public Property Ueberschrift As String Implements IGcfDialogInfo.Ueberschrift
        Get
            Return GetStringValue("Ueberschrift")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Ueberschrift", value)
        End Set
    End Property
    Public Property NurLesen As Boolean Implements IGcfDialogInfo.NurLesen
        Get
            Return GetBooleanValue("NurLesen")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "NurLesen", value)
        End Set
    End Property
    Public Property HauptDialog As Boolean Implements IGcfDialogInfo.HauptDialog
        Get
            Return GetBooleanValue("HauptDialog")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "HauptDialog", value)
        End Set
    End Property

    Public Property Style As String Implements IGcfDialogInfo.Style
        Get
            Return GetStringValue("Style")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Style", value)
        End Set
    End Property

    Public Property Docking As IGcfDialogInfo.DockingType Implements IGcfDialogInfo.Docking
        Get
            ' Any stored byte is cast to the enum without a range check, and a null cell becomes
            ' 0.
            Return CType(GetByteValue("Docking"), IGcfDialogInfo.DockingType)
        End Get
        Set(value As IGcfDialogInfo.DockingType)
            _row("Docking") = value
        End Set
    End Property

    Public Property Schluesselspalte As String Implements IGcfDialogInfo.Schluesselspalte
        Get
            Return GetStringValue("Schluesselspalte")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Schluesselspalte", value)
        End Set
    End Property

    Public Property Grafiktabelle As String Implements IGcfDialogInfo.Grafiktabelle
        Get
            Return GetStringValue("Grafiktabelle")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Grafiktabelle", value)
        End Set
    End Property

    Public Property NoDialogOpenUpdate As Boolean Implements IGcfDialogInfo.NoDialogOpenUpdate
        Get
            Return GetBooleanValue("NoDialogOpenUpdate")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "NoDialogOpenUpdate", value)
        End Set
    End Property


    Public Property AutoStyleSpalte As String Implements IGcfDialogInfo.AutoStyleSpalte
        Get
            Return GetStringValue("AutoStyleSpalte")
        End Get
        Set(value As String)
            UpdateColumn(_row, "AutoStyleSpalte", value)
        End Set
    End Property


    Public Property HasReport As Boolean Implements IGcfDialogInfo.HasReport
        Get
            Return GetBooleanValue("HasReport")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "HasReport", value)
        End Set
    End Property


    Public Property Deletable As Boolean Implements IGcfDialogInfo.Deletable
        Get
            Return GetBooleanValue("Deletable")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "Deletable", value)
        End Set
    End Property

    Public Property HelpId As Integer Implements IGcfDialogInfo.HelpId
        Get
            Return GetIntegerValue("HelpID")
        End Get
        Set(value As Integer)
            UpdateColumn(_row, "HelpID", value)
        End Set
    End Property
    Public Property MinZoom As Long Implements IGcfDialogInfo.MinZoom
        Get
            Return GetLongValue("MinZoom")
        End Get
        Set(value As Long)
            UpdateColumn(_row, "MinZoom", value)
        End Set
    End Property
    Public Property Sizable As Boolean Implements IGcfDialogInfo.Sizable
        Get
            Return GetBooleanValue("Sizable")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "Sizable", value)
        End Set
    End Property

    Public Property UeberschriftImmer As Boolean Implements IGcfDialogInfo.UeberschriftImmer
        Get
            Return GetBooleanValue("UeberschriftImmer")
        End Get
        Set(value As Boolean)
            UpdateColumn(_row, "UeberschriftImmer", value)
        End Set
    End Property

    Public Property Condition As String Implements IGcfDialogInfo.Condition
        Get
            Return GetStringValue("Condition")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Condition", value)
        End Set
    End Property
    Public Property Report As String Implements IGcfDialogInfo.Report
        Get
            Return GetStringValue("Report")
        End Get
        Set(value As String)
            UpdateColumn(_row, "Report", value)
        End Set
    End Property

    Public ReadOnly Property ColList As List(Of Column)

        Get
            ' The list is parsed from Ueberschrift with ';' only while the cache is Nothing, so
            ' later changes to Ueberschrift do not alter an already built list. An empty
            ' Ueberschrift yields Nothing, so the cache stays empty and every read parses again.
            If _colList.IsNull Then _colList = GetColListFromString(Ueberschrift, ";"c)

            Return _colList
        End Get

    End Property
    Private _colList As List(Of Column)

    ''' <summary>
    ''' Items are taken in order. A quoted item is not a column; its text becomes the alias of the
    ''' next column. For example, '"Kunde";Name{0:d};Ort' gives Name with format "{0:d}" and alias
    ''' Kunde, then Ort with no alias.
    ''' </summary>
    Public Shared Function GetColListFromString(colString As String, separator As Char) As List(Of Column)
        Dim colList As New List(Of Column)
        Dim alias_ As String = ""
        ' An empty input returns Nothing, not an empty list, so callers must check for Nothing
        ' before iterating.
        If colString.IsEmpty Then Return Nothing

        Dim list As String() = colString.Split(separator)

        For Each item As String In list
            ' Only an item whose very first character is a double quote counts as an alias,
            ' because the item is not trimmed before this test.
            If item.StartsWithIC("""") = False Then
                Dim col As New Column
                If item.Contains("{") Then
                    ' The format keeps the brace itself and everything after it, while the name is
                    ' the trimmed text before the first "{".
                    Dim pos As Integer = item.IndexOf("{")
                    col.Name = item.Remove(pos).Trim
                    col.Format = item.Substring(pos)
                Else
                    ' Without a brace the name is kept untrimmed, so "a; b" gives a second column
                    ' named " b".
                    col.Name = item
                    col.Format = ""
                End If
                col.Alias = alias_
                ' An alias applies to one column only. If two quoted items follow each other, the
                ' later one wins. A quoted item at the end of the list is dropped.
                alias_ = ""
                colList.Add(col)
            Else
                ' Every leading and trailing double quote is stripped, so """X""" becomes X.
                alias_ = item.Trim(""""c)
            End If
        Next

        Return colList
    End Function


    Friend Property ReportList As String()
        Get
            ' An empty Report cell splits into one empty entry, not into an empty array.
            Return GetStringValue("Report").Split(";"c)
        End Get
        Set(value As String())
            ' Each item loses any ';' of its own so that it cannot split into two on the next
            ' read. The items are then joined with ';'. For example, {"A=1","B;2"} is stored as
            ' "A=1;B2", and an empty array stores "".
            Dim report As String = ""
            For Each itm As String In value
                report = report & ";" & itm.Replace(";", "")
            Next

            ' Removes the ';' added before the first item. If the array holds a single empty
            ' string, the text is just ";" and so becomes "".
            If report <> "" Then report = report.Remove(0, 1)
            _row("Report") = report
        End Set
    End Property
    ''' <summary>
    ''' Searches the Report entries for one that begins with the enum name followed by "=", and
    ''' returns the trimmed text after it; the first match wins. For a member named Abcd, the prefix
    ''' is "ABCD=" with len 5, so " ABCD=Rep1 " returns "Rep1".
    ''' </summary>
    Public Function GetReportItemValue(itemName As IGcfDialogInfo.ReportItemType) As String Implements IGcfDialogInfo.GetReportItemValue

        Dim reportList As String() = Me.ReportList

        Dim s As String = itemName.ToString.ToUpper & "="
        Dim len As Integer = itemName.ToString.Length + 1

        For Each r As String In reportList

            ' Requiring more than len characters skips entries shorter than the prefix, which
            ' keeps Substring from throwing. It also skips an entry with an empty value, which
            ' ends in "" just the same.
            If r.Trim.Length > len Then

                If r.Trim.Substring(0, len).IsEqual(s, True) Then
                    Return r.Trim.Substring(len).Trim
                End If
            End If
        Next

        Return ""
    End Function

    Public Class Column
        Public Property Name As String
        Public Property Format As String
        Public Property [Alias] As String
            Get
                ' With no alias set, the column name stands in, so Alias is never empty unless
                ' Name is.
                If _alias.IsNotEmpty Then
                    Return _alias
                Else
                    Return Name
                End If
            End Get
            Set(value As String)
                _alias = value
            End Set
        End Property
        Private _alias As String

        Public Sub New()

        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

    End Class
End Class

''' <summary>
''' Control record. Unlike the dialog record, every setter assigns its cell directly on the row.
''' </summary>
Public Class GcfControlInfo
    Inherits GcfInfo
    Implements IGcfControlInfo

    Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub


    Public Property Id As Long Implements IGcfControlInfo.Id
        Get
            Return GetLongValue("ID")
        End Get
        Set(value As Long)
            _row("ID") = value
        End Set
    End Property
    Public Property DialogId As Long Implements IGcfControlInfo.DialogId
        Get
            Return GetLongValue("DialogID")
        End Get
        Set(value As Long)
            _row("DialogID") = value
        End Set
    End Property

    Public Property ParentControlId As Long Implements IGcfControlInfo.ParentControlId

        Get
            Return GetLongValue("ParentControlID")

        End Get
        Set(value As Long)
            _row("ParentControlID") = value
        End Set
    End Property


    Public Property Zeile As Byte Implements IGcfControlInfo.Zeile
        Get
            Return GetByteValue("Zeile")
        End Get
        Set(value As Byte)
            _row("Zeile") = value
        End Set
    End Property
    Public Property Spalte As Byte Implements IGcfControlInfo.Spalte
        Get
            Return GetByteValue("Spalte")
        End Get
        Set(value As Byte)
            _row("Spalte") = value
        End Set
    End Property
    Public Property Text1 As String Implements IGcfControlInfo.Text1
        Get
            Return GetStringValue("Text1")
        End Get
        Set(value As String)
            _row("Text1") = value
        End Set
    End Property
    Public Property Breite1 As Byte Implements IGcfControlInfo.Breite1
        Get
            Return GetByteValue("Breite1")
        End Get
        Set(value As Byte)
            _row("Breite1") = value
        End Set
    End Property
    Public Property Oben1 As Boolean Implements IGcfControlInfo.Oben1
        Get
            Return GetBooleanValue("Oben1")
        End Get
        Set(value As Boolean)
            _row("Oben1") = value
        End Set
    End Property
    Public Property DbSpalte As String Implements IGcfControlInfo.DbSpalte
        Get
            Return GetStringValue("DBSpalte")
        End Get
        Set(value As String)
            _row("DBSpalte") = value
        End Set
    End Property
    Public Property Hoehe As Byte Implements IGcfControlInfo.Hoehe
        Get
            Return GetByteValue("Hoehe")
        End Get
        Set(value As Byte)
            _row("Hoehe") = value
        End Set
    End Property
    Public Property Breite As Byte Implements IGcfControlInfo.Breite
        Get
            Return GetByteValue("Breite")
        End Get
        Set(value As Byte)
            _row("Breite") = value
        End Set
    End Property
    Public Property Text2 As String Implements IGcfControlInfo.Text2
        Get
            Return GetStringValue("Text2")
        End Get
        Set(value As String)
            _row("Text2") = value
        End Set
    End Property
    Public Property Breite2 As Byte Implements IGcfControlInfo.Breite2
        Get
            Return GetByteValue("Breite2")
        End Get
        Set(value As Byte)
            _row("Breite2") = value
        End Set
    End Property
    Public Property Typ As String Implements IGcfControlInfo.Typ
        Get
            Return GetStringValue("Typ")
        End Get
        Set(value As String)
            _row("Typ") = value
        End Set
    End Property
    Public Property Zugriff As Boolean Implements IGcfControlInfo.Zugriff
        Get
            Return GetBooleanValue("Zugriff")
        End Get
        Set(value As Boolean)
            _row("Zugriff") = value
        End Set
    End Property
    Public Property Style As String Implements IGcfControlInfo.Style
        Get
            Return GetStringValue("Style")
        End Get
        Set(value As String)
            _row("Style") = value
        End Set
    End Property

    Public Property Format As String Implements IGcfControlInfo.Format
        Get
            Return GetStringValue("Format")
        End Get
        Set(value As String)
            _row("Format") = value
        End Set
    End Property
    Public Property Sortierung As Integer Implements IGcfControlInfo.Sortierung
        Get
            Return GetIntegerValue("Sortierung")
        End Get
        Set(value As Integer)
            _row("Sortierung") = value
        End Set
    End Property


    Public Property Trigger As Integer Implements IGcfControlInfo.Trigger
        Get
            Return GetIntegerValue("Trigger")
        End Get
        Set(value As Integer)
            _row("Trigger") = value
        End Set
    End Property
    Public Property Funktion As String
        Get
            Return GetStringValue("Funktion")
        End Get
        Set(value As String)
            _row("Funktion") = value
        End Set
    End Property
    Friend Property FunktionList As String()
        Get
            ' Same packing as the dialog's Report list: one ';'-separated string of entries, which
            ' the setter below rebuilds.
            Return GetStringValue("Funktion").Split(";"c)
        End Get
        Set(value As String())
            Dim funk As String = ""
            For Each itm As String In value
                funk = funk & ";" & itm.Replace(";", "")
            Next

            If funk <> "" Then funk = funk.Remove(0, 1)
            _row("Funktion") = funk
        End Set
    End Property

    ''' <summary>
    ''' Works like GetReportItemValue on the Funktion cell. For ConnFilter the prefix is
    ''' "CONNFILTER=" with len 11, so the entry "ConnFilter=Status='offen'" returns
    ''' "Status='offen'", keeping everything after the first "=".
    ''' </summary>
    Public Function GetFunktionItemValue(itemName As IGcfControlInfo.ItemNameEnum) As String Implements IGcfControlInfo.GetFunktionItemValue

        Dim s As String = $"{itemName.ToString.ToUpper}="
        Dim len As Integer = itemName.ToString.Length + 1

        For Each f As String In FunktionList

            If f.Trim.Length > len Then

                If f.Trim.Substring(0, len).IsEqual(s, True) Then
                    Return f.Trim.Substring(len).Trim
                End If
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Replaces the first entry whose prefix matches, or appends a new one. The whole list is then
    ''' written back through FunktionList, so any ';' in the value is removed.
    ''' </summary>
    Public Sub SetFunktionItemValue(itemName As IGcfControlInfo.ItemNameEnum, value As String) Implements IGcfControlInfo.SetFunktionItemValue
        Dim funkList As String() = FunktionList

        Dim s As String = itemName.ToString.ToUpper & "="
        Dim len As Integer = itemName.ToString.Length + 1
        Dim found As Boolean
        Dim index As Integer = -1
        For Each f As String In funkList
            index += 1
            If f.Length > len Then

                If f.Substring(0, len).IsEqual(s, True) Then
                    found = True
                    Exit For
                End If
            End If
        Next

        ' When nothing matched, the array grows by one and the index points at the new last slot.
        ' Starting from an empty Funktion cell, the list {""} becomes {"", "ConnFilter=v"} and is
        ' stored as ";ConnFilter=v". The getter still finds the entry, because the empty one fails
        ' its length test.
        If Not found Then
            index = funkList.Length
            Array.Resize(funkList, index + 1)
        End If
        ' The key is written in the enum's own casing, not in upper case as the search prefix is.
        funkList(index) = itemName.ToString & "=" & value

        FunktionList = funkList
    End Sub


    Public Property ToolTip As String
        Get
            Return GetStringValue("Tooltip")
        End Get
        Set(value As String)
            _row("Tooltip") = value
        End Set
    End Property



    ''' <summary>
    ''' Stored as the ConnFilter entry inside Funktion, not in a column of its own.
    ''' </summary>
    Public Property Filter As String
        Get
            Return GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ConnFilter)

        End Get
        Set(value As String)
            SetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ConnFilter, value)

        End Set
    End Property

    Public Function GetFilterValues() As IEnumerable(Of KeyValuePair(Of String, Object))
        Dim values As New List(Of KeyValuePair(Of String, Object))

        ' Only the part before the first "=" and the part after it are used; any further "=" parts
        ' are ignored.
        Dim s As String() = Filter.Split("="c)

        ' A filter without "=", including an empty one, splits into a single part and throws.
        If s.Count < 2 Then
            Throw New NotImplementedException("Dieser Operator im Filter wird nicht unterstützt")
        End If

        ' The key is kept untrimmed, while the value loses its surrounding quotes and apostrophes.
        ' For example, "Status='offen'" gives the pair (Status, offen).
        values.Add(New KeyValuePair(Of String, Object)(s(0), s(1).Trim(""""c, "'"c)))

        Return values
    End Function

    Public Function GetColumns() As List(Of GcfDialogInfo.Column)
        ' Reads the Ue entry (prefix "UE=") and parses it as a column list separated by commas
        ' rather than ';'. It returns Nothing when the entry is missing or empty.
        Dim l As String = GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Ue)
        Return GcfDialogInfo.GetColListFromString(l, ","c)
    End Function
End Class

''' <summary>
''' Describes a relation between two tables, Tab1/Link1 and Tab2/Link2. The helpers below pick a
''' side by matching a table name.
''' </summary>
Public Class GcfLinkInfo
    Inherits GcfInfo
    Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub


    Public Property Id As Long
        Get
            Return GetLongValue("ID")
        End Get
        Set(value As Long)
            _row("ID") = value
        End Set
    End Property

    Public Property Verbindung As String
        Get
            Return GetStringValue("Verbindung")
        End Get
        Set(value As String)
            _row("Verbindung") = value
        End Set
    End Property

    Public Property Tab1 As String
        Get
            Return GetStringValue("Tab1")
        End Get
        Set(value As String)
            _row("Tab1") = value
        End Set
    End Property

    Public Property Link1 As String
        Get
            Return GetStringValue("Link1")
        End Get
        Set(value As String)
            _row("Link1") = value
        End Set
    End Property

    Public Property Tab2 As String
        Get
            Return GetStringValue("Tab2")
        End Get
        Set(value As String)
            _row("Tab2") = value
        End Set
    End Property

    Public Property Link2 As String
        Get
            Return GetStringValue("Link2")
        End Get
        Set(value As String)
            _row("Link2") = value
        End Set
    End Property

    Public Property InterLink As String
        Get
            Return GetStringValue("interlink")
        End Get
        Set(value As String)
            _row("interlink") = value
        End Set
    End Property

    Public Property KeineLoeschweitergabe As Boolean
        Get
            Return GetBooleanValue("KeineLoeschWeitergabe")
        End Get
        Set(value As Boolean)
            _row("KeineLoeschWeitergabe") = value
        End Set
    End Property


    ''' <summary>
    ''' Tab1 is tested first. For a link whose two tables are the same, the name therefore matches
    ''' the Tab1 side: this returns Tab2, GetOtherKey returns Link2 and GetKey returns Link1. A name
    ''' matching neither side throws.
    ''' </summary>
    Public Function GetOtherTable(tableName As String) As String
        If Tab1.IsEqual(tableName, True) Then Return Tab2
        If Tab2.IsEqual(tableName, True) Then Return Tab1
        Throw New Exception(tableName & " existiert nicht in LinkID=" & Id & ".")
    End Function

    Public Function GetOtherKey(tableName As String) As String
        If Tab1.IsEqual(tableName, True) Then Return Link2
        If Tab2.IsEqual(tableName, True) Then Return Link1
        Throw New Exception(tableName & " existiert nicht in LinkID=" & Id & ".")
    End Function

    Public Function GetKey(tableName As String) As String
        If Tab1.IsEqual(tableName, True) Then Return Link1
        If Tab2.IsEqual(tableName, True) Then Return Link2
        Throw New Exception(tableName & " existiert nicht in LinkID=" & Id & ".")
    End Function

End Class

Public Class GcfListValueInfo
    Inherits GcfInfo
    Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub

    Public Property ListId As Long
        Get
            Return GetLongValue("ListID")
        End Get
        Set(value As Long)
            _row("ListID") = value
        End Set
    End Property

    Public Property Sort As Long
        Get
            Return GetLongValue("Sort")
        End Get
        Set(value As Long)
            _row("Sort") = value
        End Set
    End Property

    Public Property Value As String
        Get
            Return GetStringValue("Value")
        End Get
        Set(value As String)
            _row("Value") = value
        End Set
    End Property

End Class

''' <summary>
''' Builds a font and colour description from one style row. Every read of Style computes it again
''' from the current cells.
''' </summary>
Public Class GcfStyleInfo
    Inherits GcfInfo


    Public Structure DeveloperFontStyle
        Public Font As Drawing.Font
        Public ForeColor As Drawing.Color
        Public Typ As DeveloperFontStyleType
    End Structure

    ''' <summary>
    ''' GetFontStyle only ever assigns Label (0), Editor (1) or All (3). The other members are not
    ''' produced here.
    ''' </summary>
    Public Enum DeveloperFontStyleType As Byte
        Label = 0
        Editor = 1
        All = 3
        ' Names the record card (025, the newer Developer generation) uses
        Allgemein = 4
        BOX = 5
        Border = 6
        BorderShadow = 7
        Caption = 8
        Control = 9
        ControlCaptionTitle = 10
        DropDownWindow = 11
        Edit = 12
        GCF_Controls = 13
        GroupBoxHeader = 14
        Header = 15
        ListBox = 16
        [Static] = 17
        Value = 18
        Worksheet = 19
    End Enum

    Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub


    ''' <summary>
    ''' Each read creates a new Font, which the caller then owns.
    ''' </summary>
    Public ReadOnly Property Style As DeveloperFontStyle
        Get

            Return GetFontStyle()
        End Get
    End Property


    Private Function GetFontStyle() As DeveloperFontStyle
        Dim fontStyle As New DeveloperFontStyle
        fontStyle.Font = GetFont()
        fontStyle.ForeColor = GetColor()
        Dim label As Boolean = GetBooleanValue("Label")
        Dim editor As Boolean = GetBooleanValue("Editor")
        ' When both flags are set the type is All, and when only one is set it is that one. When
        ' neither is set the field keeps its default of 0, which is Label.
        If label AndAlso editor Then
            fontStyle.Typ = DeveloperFontStyleType.All
        Else
            If label Then fontStyle.Typ = DeveloperFontStyleType.Label
            If editor Then fontStyle.Typ = DeveloperFontStyleType.Editor
        End If
        Return fontStyle
    End Function

    Private Function GetFont() As Drawing.Font
        ' SystemFonts returns a new Font instance on each access. This copy only supplies
        ' fallbacks and is disposed in the Finally below.
        Dim font As Drawing.Font = Drawing.SystemFonts.DialogFont
        Dim fontStyle As Byte = font.Style
        ' CByte rounds the fractional point size, for example 8.25 to 8. Sizes are held as whole
        ' points from here on.
        Dim fontSize As Byte = CByte(font.Size)
        Dim fontFamily As Drawing.FontFamily = font.FontFamily

        If Not _row.IsNull("FontFamily") Then
            Dim fam As String = GetStringValue("FontFamily")
            ' The FontFamily constructor throws ArgumentException for a family name that is not
            ' installed. The Finally still disposes the dialog font.
            fontFamily = New Drawing.FontFamily(fam)
        End If
        If Not _row.IsNull("FontSize") Then
            fontSize = GetByteValue("FontSize")
            ' A stored 0 counts as "not set" and falls back to the dialog font size, the same as a
            ' null cell.
            If fontSize = 0 Then fontSize = CByte(font.Size)
        End If
        ' The flags are added onto the dialog font's own style bits before the byte is cast back
        ' to FontStyle.
        If GetBooleanValue("FontBold") Then
            fontStyle += Drawing.FontStyle.Bold
        End If
        If GetBooleanValue("FontItalic") Then
            fontStyle += Drawing.FontStyle.Italic
        End If
        If GetBooleanValue("FontUnderline") Then
            fontStyle += Drawing.FontStyle.Underline
        End If
        Try
            ' The size is interpreted in points, whatever unit the dialog font used.
            Return New Drawing.Font(fontFamily, fontSize, CType(fontStyle, Drawing.FontStyle), Drawing.GraphicsUnit.Point)
        Finally
            font.Dispose()
        End Try
    End Function

    Private Function GetColor() As Drawing.Color
        ' The system text colour is used only when all three channels are null. If any one of them
        ' is set, the missing channels read as 0. For example, Red null, Green 128 and Blue null
        ' give (0, 128, 0).
        If _row.IsNull("ColorRed") AndAlso _row.IsNull("ColorGreen") AndAlso _row.IsNull("ColorBlue") Then
            Return Drawing.SystemColors.WindowText
        End If

        Dim foreColor As Drawing.Color
        Dim red As Integer = CInt(GetLongValue("ColorRed"))
        Dim green As Integer = CInt(GetLongValue("ColorGreen"))
        Dim blue As Integer = CInt(GetLongValue("ColorBlue"))
        ' Color.FromArgb throws ArgumentException for any channel outside 0 to 255.
        foreColor = Drawing.Color.FromArgb(red, green, blue)
        Return foreColor
    End Function

End Class
End Namespace
