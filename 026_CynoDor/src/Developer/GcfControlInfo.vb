' Exposes one control-configuration DataRow as typed properties, with each getter reading a cell
' and each setter writing it straight back into the same row. Number and flag columns go through
' the GcfInfo helpers, so an empty (DBNull) cell reads as 0 or False, and text columns go through
' DataTools.GetTrimmedRecValueS. The Funktion cell holds a semicolon-separated list of NAME=value
' entries. FunktionList splits and rejoins that list, and GetFunktionItemValue and
' SetFunktionItemValue look up single entries in it. Filter and GetColumns are built on those
' lookups, reading the FLTR and COLUMNS entries.
Imports System.Data
Imports CynoDor.Data
Namespace Developer
''' <summary>
''' Kapselt den Zugriff auf Kontroll-Konfigurations-Daten
''' </summary>
Public Class GcfControlInfo : Inherits GcfInfo
    Implements Contracts.Developer.IGcfControlInfo

    ''' <summary>
    ''' The row is kept by the base class and never copied, so every setter changes the row that the
    ''' caller's DataTable holds.
    ''' </summary>
    Friend Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub


    ''' <summary>
    ''' The setters assign the cell with no checks of their own, so a value the column cannot store
    ''' fails in the DataRow assignment, not here.
    ''' </summary>
    Public Property Id As Long Implements Contracts.Developer.IGcfControlInfo.Id
        Get
            Return GetLongValue("ID")
        End Get
        Set(value As Long)
            _row.Item("ID") = value
        End Set
    End Property
#Region "Public Properties"
    Public Property DialogId As Long Implements Contracts.Developer.IGcfControlInfo.DialogId
        Get
            Return GetLongValue("DialogID")
        End Get
        Set(value As Long)
            _row.Item("DialogID") = value
        End Set
    End Property
    Public Property ParentControlId As Long
        Get
            Return GetLongValue("ParentControlID")
        End Get
        Set(value As Long)
            _row.Item("ParentControlID") = value
        End Set
    End Property
    ''' <summary>
    ''' The getter converts with CByte, so a stored value outside 0–255 raises an OverflowException
    ''' instead of being clipped; the same holds for Spalte, Breite1, Hoehe, Breite and Breite2.
    ''' </summary>
    Public Property Zeile As Byte Implements Contracts.Developer.IGcfControlInfo.Zeile
        Get
            Return GetByteValue("Zeile")
        End Get
        Set(value As Byte)
            _row.Item("Zeile") = value
        End Set
    End Property
    Public Property Spalte As Byte Implements Contracts.Developer.IGcfControlInfo.Spalte
        Get
            Return GetByteValue("Spalte")
        End Get
        Set(value As Byte)
            _row.Item("Spalte") = value
        End Set
    End Property
    Public Property Text1 As String Implements Contracts.Developer.IGcfControlInfo.Text1
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Text1")
        End Get
        Set(value As String)
            _row.Item("Text1") = value
        End Set
    End Property
    Public Property Breite1 As Byte Implements Contracts.Developer.IGcfControlInfo.Breite1
        Get
            Return GetByteValue("Breite1")
        End Get
        Set(value As Byte)
            _row.Item("Breite1") = value
        End Set
    End Property
    Public Property Oben1 As Boolean Implements Contracts.Developer.IGcfControlInfo.Oben1
        Get
            Return GetBooleanValue("Oben1")
        End Get
        Set(value As Boolean)
            _row.Item("Oben1") = value
        End Set
    End Property
    Public Property DbSpalte As String Implements Contracts.Developer.IGcfControlInfo.DbSpalte
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "DBSpalte")
        End Get
        Set(value As String)
            _row.Item("DBSpalte") = value
        End Set
    End Property
    Public Property Hoehe As Byte Implements Contracts.Developer.IGcfControlInfo.Hoehe
        Get
            Return GetByteValue("Hoehe")
        End Get
        Set(value As Byte)
            _row.Item("Hoehe") = value
        End Set
    End Property
    Public Property Breite As Byte Implements Contracts.Developer.IGcfControlInfo.Breite
        Get
            Return GetByteValue("Breite")
        End Get
        Set(value As Byte)
            _row.Item("Breite") = value
        End Set
    End Property
    Public Property Text2 As String Implements Contracts.Developer.IGcfControlInfo.Text2
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Text2")
        End Get
        Set(value As String)
            _row.Item("Text2") = value
        End Set
    End Property
    Public Property Breite2 As Byte Implements Contracts.Developer.IGcfControlInfo.Breite2
        Get
            Return GetByteValue("Breite2")
        End Get
        Set(value As Byte)
            _row.Item("Breite2") = value
        End Set
    End Property
    Public Property Typ As String Implements Contracts.Developer.IGcfControlInfo.Typ
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Typ")
        End Get
        Set(value As String)
            _row.Item("Typ") = value
        End Set
    End Property
    Public Property Zugriff As Boolean Implements Contracts.Developer.IGcfControlInfo.Zugriff
        Get
            Return GetBooleanValue("Zugriff")
        End Get
        Set(value As Boolean)
            _row.Item("Zugriff") = value
        End Set
    End Property
    Public Property Style As String Implements Contracts.Developer.IGcfControlInfo.Style
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Style")
        End Get
        Set(value As String)
            _row.Item("Style") = value
        End Set
    End Property
    Public Property Format As String Implements Contracts.Developer.IGcfControlInfo.Format
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Format")
        End Get
        Set(value As String)
            _row.Item("Format") = value
        End Set
    End Property
    Public Property Sortierung As Integer Implements Contracts.Developer.IGcfControlInfo.Sortierung
        Get
            Return GetIntegerValue("Sortierung")
        End Get
        Set(value As Integer)
            _row.Item("Sortierung") = value
        End Set
    End Property
    Public Property Trigger As Integer Implements Contracts.Developer.IGcfControlInfo.Trigger
        Get
            Return GetIntegerValue("Trigger")
        End Get
        Set(value As Integer)
            _row.Item("Trigger") = value
        End Set
    End Property

    ''' <summary>
    ''' The raw list that FunktionList, the item get and set methods, and Filter all parse and
    ''' rewrite; writing it here replaces every entry at once.
    ''' </summary>
    Public Property Funktion As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Funktion")
        End Get
        Set(value As String)
            _row.Item("Funktion") = value
        End Set
    End Property

    ''' <summary>
    ''' The getter splits the trimmed cell on ';' without trimming the parts, so "FLTR=a; COLUMNS=x"
    ''' yields "FLTR=a" and " COLUMNS=x". An empty cell yields a single empty string.
    ''' </summary>
    Friend Property FunktionList As String()
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Funktion").Split(";"c)
        End Get
        Set(Value As String())
            ' Each part is prefixed with ';' after its own semicolons are removed, so {"A", "B;C"}
            ' builds ";A;BC". Removing the first character then stores "A;BC". An empty array
            ' leaves the list as "" and clears the cell.
            Dim list As String = ""

            For Each s In Value
                list &= ";" & s.Replace(";", "")
            Next
            If list <> "" Then list = list.Remove(0, 1)
            _row.Item("Funktion") = list
        End Set
    End Property

    ''' <summary>
    ''' Builds "NAME=" from the upper-cased enum name and compares the first searchlen characters of
    ''' each trimmed entry with it. The first match wins, and the rest of that entry is returned
    ''' trimmed. For the entry "FLTR= Status='A' " this gives "Status='A'".
    ''' </summary>
    Public Function GetFunktionItemValue(itemName As Contracts.Developer.IGcfControlInfo.ItemNameEnum) As String _
        Implements Contracts.Developer.IGcfControlInfo.GetFunktionItemValue
        Dim searchText As String = String.Format("{0}=", itemName.ToString.ToUpper)
        Dim searchlen As Integer = itemName.ToString.Length + 1
        For Each funk In FunktionList
            ' The entry must be longer than "NAME=", so an entry with nothing after the equals
            ' sign is not matched, and "" is returned just as when no entry exists.
            If funk.Trim.Length > searchlen Then
                If funk.Trim.Substring(0, searchlen).IsEqual(searchText) Then
                    Return funk.Trim.Substring(searchlen).Trim
                End If
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Looks for the first entry starting with "NAME=" and replaces it in place, or appends a new
    ''' entry when none matches. The new entry is written with the enum name as ToString gives it.
    ''' The whole list is then stored back through the FunktionList setter, which removes any ';'
    ''' inside value.
    ''' </summary>
    Public Sub SetFunktionItemValue(itemName As Contracts.Developer.IGcfControlInfo.ItemNameEnum,
                                    value As String) _
        Implements Contracts.Developer.IGcfControlInfo.SetFunktionItemValue
        Dim tmpList As String() = FunktionList
        Dim searchText As String = String.Concat(itemName.ToString.ToUpper, "=")
        Dim searchlen As Integer = itemName.ToString.Length + 1
        Dim found As Boolean
        Dim idx As Integer = -1
        For Each funk In tmpList
            idx += 1
            ' Unlike the getter, this comparison uses the entry untrimmed, so an entry that begins
            ' with a space is not treated as a match.
            If funk.Length > searchlen Then
                If funk.Substring(0, searchlen).IsEqual(searchText) Then
                    found = True
                    Exit For
                End If
            End If
        Next
        If Not found Then
            ' Grows the array by one slot and keeps the existing entries, so idx points at the new
            ' last element.
            idx = tmpList.Length
            ReDim Preserve tmpList(idx)
        End If
        tmpList(idx) = [String].Concat(itemName.ToString(), "=", value)
        FunktionList = tmpList
    End Sub

    Public Property ToolTip As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Tooltip")
        End Get
        Set(value As String)
            _row.Item("Tooltip") = value
        End Set
    End Property

    ''' <summary>
    ''' Not a cell of its own: it reads and writes the FLTR entry inside the Funktion list.
    ''' </summary>
    Public Property Filter As String
        Get
            Return GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.FLTR)
        End Get
        Set(value As String)
            SetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.FLTR, value)
        End Set
    End Property

    ''' <summary>
    ''' Splits the filter text on '=' and returns one pair, made of the part before the first '=' as
    ''' the key and the second part with surrounding " and ' removed as the value. "Status='A'"
    ''' gives ("Status", "A"). The key keeps any spaces, and parts after a second '=' are dropped.
    ''' </summary>
    Public Function GetFilterValues() As IEnumerable(Of KeyValuePair(Of String, Object)) Implements Contracts.Developer.IGcfControlInfo.GetFilterValues
        Dim lst As New List(Of KeyValuePair(Of String, Object))
        Dim filtExprList As String() = Filter.Split({"="c})
        ' A filter without '=' (including an empty filter, which splits into one part) raises this
        ' exception.
        If filtExprList.Count < 2 Then Throw New NotImplementedException("Dieser Operator im Filter wird nicht unterstützt")
        lst.Add(New KeyValuePair(Of String, Object)(filtExprList(0), filtExprList(1).Trim(""""c, "'"c)))

        Return lst
    End Function

    ''' <summary>
    ''' Parses the COLUMNS entry with ',' as the separator. When the entry is missing or empty, the
    ''' parser returns Nothing instead of an empty list.
    ''' </summary>
    Public Function GetColumns() As List(Of GcfDialogInfo.Column) Implements Contracts.Developer.IGcfControlInfo.GetColumns
        Return GcfDialogInfo.GetColListFromString(GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.COLUMNS), ","c)
    End Function

#End Region

End Class
End Namespace
