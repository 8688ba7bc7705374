Imports CynoDor.Data.ADO.Tools
Imports DataTypes = CynoDor.Contracts.Data.Tables

Namespace Data.Tables.Gcf

''' <summary>CynoDor-Tabelle: Link</summary>
Public Class Link
    ''' <summary>Liefert die Tabelleninformationen für das Strukturtool</summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As DataTools.TableInfo = New DataTools.TableInfo
        tabInfo.TableName = Link.TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColTab1, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColLink1, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColTab2, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColLink2, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColVerbindung, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColInterlink, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColLinktyp, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Link.ColKeineloeschweitergabe, .DataTypeFullName = GetType(Boolean).FullName})
        Return tabInfo
    End Function

    Private ReadOnly _dt As DataTable

    ''' <summary>Konstruktor</summary>
    Public Sub New(dt As DataTable)
        _dt = dt
    End Sub

    ''' <summary>Liefert die Datentabelle</summary>
    Public ReadOnly Property LinkDataTable As DataTable
        Get
            Return _dt
        End Get
    End Property

    ''' <summary> TableName of the table. </summary>
    Public Const TableName As String = "Link"

    ''' <summary> ColumnName of column 'ID'. </summary>
    Public Const ColId As String = "ID"

    ''' <summary> ColumnName of column 'Tab1'. </summary>
    Public Const ColTab1 As String = "Tab1"

    ''' <summary> ColumnName of column 'Link1'. </summary>
    Public Const ColLink1 As String = "Link1"

    ''' <summary> ColumnName of column 'Tab2'. </summary>
    Public Const ColTab2 As String = "Tab2"

    ''' <summary> ColumnName of column 'Link2'. </summary>
    Public Const ColLink2 As String = "Link2"

    ''' <summary> ColumnName of column 'Verbindung'. </summary>
    Public Const ColVerbindung As String = "Verbindung"

    ''' <summary> ColumnName of column 'interlink'. </summary>
    Public Const ColInterlink As String = "interlink"

    ''' <summary> ColumnName of column 'LinkTyp'. </summary>
    Private Const ColLinktyp As String = "LinkTyp"

    ''' <summary> ColumnName of column 'KeineLoeschWeitergabe'. </summary>
    Public Const ColKeineloeschweitergabe As String = "KeineLoeschWeitergabe"

    ''' <summary>Liefert true, wenn ein Link bereits existiert</summary>
    Public Function LinkExists(vonTab As String, nachTab As String) As Boolean
        Dim ltav As DataView = New DataView(_dt)
        Dim linkFilter As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})",
                                                 ColTab1, HQ(vonTab), ColTab2, HQ(nachTab),
                                                 ColTab1, HQ(nachTab), ColTab2, HQ(vonTab))
        ltav.RowFilter = linkFilter
        If ltav.Count < 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>Liefert true, wenn ein Link bereits existiert</summary>
    Public Function LinkExists(linkId As Int32, vonTab As String) As Boolean
        Dim ltav As DataView = New DataView(_dt)
        Dim linkFilter As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})",
                                                 ColId, linkId.ToString(), ColTab1, HQ(vonTab),
                                                 ColId, linkId.ToString(), ColTab2, HQ(vonTab))
        ltav.RowFilter = linkFilter
        If ltav.Count < 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>Liefert Link-ID aus Tab-Link</summary>
    Public Function GetLinkId(vonTab As String, nachTab As String) As Integer
        Dim ltav As DataView = New DataView(_dt)
        Dim linkFilter As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})",
                                                 ColTab1, HQ(vonTab), ColTab2, HQ(nachTab),
                                                 ColTab1, HQ(nachTab), ColTab2, HQ(vonTab))
        ltav.RowFilter = linkFilter
        If ltav.Count < 1 Then
            Return 0
        Else
            Return CInt(ltav.Item(0).Item(ColId))
        End If
    End Function

    ''' <summary>Liefert eine Linkliste von einem GCF-Satz aus</summary>
    Public Function GetLinkInfos(vonTab As String, nachTab As String) As DataTypes.ILink.LinkInfo()
        Dim filter As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})",
                                                 ColTab1, HQ(vonTab), ColTab2, HQ(nachTab),
                                                 ColTab1, HQ(nachTab), ColTab2, HQ(vonTab))
        Return GetLinkInfosMain(vonTab, filter)
    End Function

    ''' <summary>Liefert eine Linkliste von Key-Col aus der GCF Tabelle als Generic.List aus; zw. vonTab --> nachTab, auch Umkehrungen</summary>
    Public Function GetLinkInfosList(vonTab As String, nachTab As String) As Generic.List(Of DataTypes.ILink.LinkInfo())
        Dim filter As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})",
                                                 ColTab1, HQ(vonTab), ColTab2, HQ(nachTab),
                                                 ColTab1, HQ(nachTab), ColTab2, HQ(vonTab))
        Dim linkInfos As Generic.List(Of DataTypes.ILink.LinkInfo()) = GetLinkInfosMainGenericList(vonTab, filter)
        Return linkInfos
    End Function

    ''' <summary>Liefert eine Linkliste von einem GCF-Satz aus; zw. vonTab --> nachTab, ohne Umkehrungen</summary>
    Public Function GetForwardLinkInfos(vonTab As String, nachTab As String) As DataTypes.ILink.LinkInfo()
        Dim filter As String = GetForwardLinkInfosFilter(vonTab, nachTab)
        Return GetLinkInfosMain(vonTab, filter)
    End Function


    ''' <summary>Liefert eine Linkliste als Generic.List von einem GCF-Satz aus; zw. vonTab --> nachTab, ohne Umkehrungen</summary>
    Public Function GetForwardLinkInfosList(vonTab As String, nachTab As String) As Generic.List(Of DataTypes.ILink.LinkInfo())
        Dim filter As String = GetForwardLinkInfosFilter(vonTab, nachTab)
        Return GetLinkInfosMainGenericList(vonTab, filter)
    End Function

    ''' <summary>Liefert den Filter für GetForwardLinkInfos</summary>
    Private Function GetForwardLinkInfosFilter(vonTab As String, nachTab As String) As String
        Return String.Format("({0} = {1} AND {2} = {3})", ColTab1, HQ(vonTab), ColTab2, HQ(nachTab))
    End Function

    ''' <summary>Liefert eine Linkliste von einem GCF-Satz aus</summary>
    Public Function GetLinkInfos(id As Int32, vonTab As String) As DataTypes.ILink.LinkInfo()
        Dim filter As String = "ID=" & id
        Return GetLinkInfosMain(vonTab, filter)
    End Function

    ''' <summary> Liefert die Funktion eine Liste der verlinkten Tabellen (zw. tab1 --> tab2 und tab2 --> tab1) </summary>
    Public Function GetLinkedTables(tblName As String) As ArrayList
        Return GetLinkedTables(tblName, False)
    End Function

    ''' <summary> Liefert die Funktion eine Liste der verlinkten Tabellen (nur von tab1 --> tab2) </summary>
    Public Function GetForwardLinkedTables(tblName As String) As ArrayList
        Return GetLinkedTables(tblName, True)
    End Function

    ''' <summary> Liefert die Funktion eine Liste der verlinkten Tabellen, ggf. auch nur nach tab2 </summary>
    Private Function GetLinkedTables(tblName As String, forwardOnly As Boolean) As ArrayList

        Dim nachTbl As String
        Dim linkList As New ArrayList

        If tblName Is Nothing Then
            Return linkList
        End If

        Dim ltav As DataView = New DataView(_dt)
        Dim linkFilter As String = "Tab1=" & HQ(tblName)

        If forwardOnly = False Then
            linkFilter &= " OR "
            linkFilter &= "Tab2=" & HQ(tblName)
        End If

        ltav.RowFilter = linkFilter

        ' Tabellenliste zusammenstellen
        For i As Integer = 0 To ltav.Count - 1
            If ltav.Item(i).Row("Tab1").ToString().IsEqual(tblName, True) Then
                nachTbl = ltav.Item(i).Row("Tab2").ToString()
            Else
                nachTbl = ltav.Item(i).Row("Tab1").ToString()
            End If

            If linkList.Contains(nachTbl) = False Then
                linkList.Add(nachTbl)
            End If

        Next
        linkList.Sort()

        Return linkList

    End Function

    ''' <summary> Liefert die Funktion eine Liste der verlinkten Tabellen (zw. tab1 --> tab2 und tab2 --> tab1) </summary>
    Public Function GetLinkedTables(tblName As String, keyCol As String) As ArrayList
        Dim singleLinkInfoList As Generic.List(Of DataTypes.ILink.LinkInfo) = New Generic.List(Of DataTypes.ILink.LinkInfo)
        Return GetLinkedTablesAndSingleLink(tblName, keyCol, singleLinkInfoList)
    End Function

    ''' <summary> Liefert die Funktion eine Liste von Singlelinks (zw. tab1 --> tab2 und tab2 --> tab1) </summary>
    Public Sub GetJoinLinkedTables(tblName As String, keyCol As String, ByRef singleLinkInfoList As Generic.List(Of DataTypes.ILink.LinkInfo))
        GetLinkedTablesAndSingleLink(tblName, keyCol, singleLinkInfoList)
    End Sub


    ''' <summary>Liefert die Tabellennamen aus der GCF Tabelle als Arraylist aus; zw. vonTab --> nachTab, auch Umkehrungen, abhängig von KeyCol</summary>
    Private Function GetLinkedTablesAndSingleLink(tblName As String, keyCol As String, ByRef singleLinkInfoList As Generic.List(Of DataTypes.ILink.LinkInfo)) As ArrayList
        Dim linkList As New ArrayList
        Dim singleLinkInfo As DataTypes.ILink.LinkInfo
        Dim ltav As DataView = New DataView(_dt)

        If tblName Is Nothing Then
            Return Nothing
        End If

        Dim linkFilter As String = "Tab1=" & HQ(tblName)
        linkFilter &= " OR "
        linkFilter &= "Tab2=" & HQ(tblName)

        ltav.RowFilter = linkFilter
        ' Tabellenliste zusammenstellen
        For i As Integer = 0 To ltav.Count - 1
            Dim Linktabelle As String = Nothing
            singleLinkInfo = New DataTypes.ILink.LinkInfo
            singleLinkInfo.VonTab = tblName
            singleLinkInfo.VonTabKey = keyCol

            If ltav.Item(i).Row("Tab1").ToString().IsEqual(tblName, True) Then
                If ltav.Item(i).Row("Link1").ToString.Trim.IsEqual(keyCol.Trim, True) Then
                    Linktabelle = ltav.Item(i).Row("Tab2").ToString()
                    singleLinkInfo.NachTabKey = ltav.Item(i).Row("Link2").ToString()
                End If
            Else
                If ltav.Item(i).Row("Link2").ToString().Trim.IsEqual(keyCol.Trim, True) Then
                    Linktabelle = ltav.Item(i).Row("Tab1").ToString()
                    singleLinkInfo.NachTabKey = ltav.Item(i).Row("Link1").ToString()
                End If
            End If

            If Not Linktabelle Is Nothing Then
                If linkList.Contains(Linktabelle) = False Then
                    linkList.Add(Linktabelle)
                End If

                If CStr(ltav.Item(i).Row(Link.ColVerbindung)) = DataTypes.ILink.LinkVerbindung.OneToOne.ToString() Then
                    singleLinkInfo.NachTab = Linktabelle
                    singleLinkInfoList.Add(singleLinkInfo)
                End If
            End If
        Next
        linkList.Sort()
        ltav.RowFilter = ""
        Return linkList

    End Function

    ''' <summary> Ermitteln der Linklist mit GCF Link,Link2 je Table</summary>
    Public Function GetLinkCollist(tblName As String) As Generic.List(Of String)
        Dim Linkcols As New Generic.List(Of String)
        Linkcols.Clear()
        Dim ltav As DataView = New DataView(_dt)

        If tblName Is Nothing Then
            Return Nothing
        End If

        Dim linkFilter As String = "Tab1=" & HQ(tblName)
        linkFilter &= " OR "
        linkFilter &= "Tab2=" & HQ(tblName)

        ltav.RowFilter = linkFilter

        tblName = tblName.Trim.ToUpper
        ' Tabellenliste zusammenstellen
        For i As Integer = 0 To ltav.Count - 1
            If ltav.Item(i).Row("Tab1").ToString().Trim.IsEqual(tblName, True) Then
                Dim Linkcol As String = ltav.Item(i).Row("Link1").ToString()
                If Not Linkcol Is Nothing AndAlso Linkcol <> "" Then
                    If Not Linkcols.Contains(Linkcol) Then
                        Linkcols.Add(Linkcol)
                    End If
                End If
            End If
            If ltav.Item(i).Row("Tab2").ToString().Trim.IsEqual(tblName, True) Then
                Dim Linkcol As String = ltav.Item(i).Row("Link2").ToString()
                If Not Linkcol Is Nothing AndAlso Linkcol <> "" Then
                    If Not Linkcols.Contains(Linkcol) Then
                        Linkcols.Add(Linkcol)
                    End If
                End If

            End If
        Next
        Return Linkcols
    End Function

    ''' <summary>Liefert die Main die Links</summary>
    Private Function GetLinkInfosMain(vonTab As String, rowFilter As String) As DataTypes.ILink.LinkInfo()
        Dim linkInfos() As DataTypes.ILink.LinkInfo = Nothing
        Dim riVor As Boolean
        Dim ltav As New DataView(_dt)
        ltav.RowFilter = rowFilter

        If ltav.Count > 0 Then
            Dim interlinkListe As String = ""
            Dim singleLink As DataTypes.ILink.LinkInfo = GetSingleLinkInfo(vonTab, ltav.Item(0).Row, riVor, interlinkListe)
            If singleLink Is Nothing Then
                Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
            Else
                linkInfos = singleLink.ToNewArray()
                If singleLink.Verbindung = DataTypes.ILink.LinkVerbindung.Interlink Then
                    If Not (AddLinklisteInterlink(linkInfos, interlinkListe, riVor)) Then
                        Return Nothing
                    End If
                End If
            End If
        End If
        If linkInfos Is Nothing Then
            Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
        End If
        Return linkInfos
    End Function

    ''' <summary>Liefert die Main die Links als Generic Liste</summary>
    Private Function GetLinkInfosMainGenericList(vonTab As String, rowFilter As String) As Generic.List(Of DataTypes.ILink.LinkInfo())

        Dim linkInfos() As DataTypes.ILink.LinkInfo
        Dim riVor As Boolean
        Dim linkInfosList As Generic.List(Of DataTypes.ILink.LinkInfo()) = New Generic.List(Of DataTypes.ILink.LinkInfo())
        Dim ltav As DataView = New DataView(_dt)
        ltav.RowFilter = rowFilter

        If ltav.Count > 0 Then
            For Each drv As DataRowView In ltav
                ' add one linkinfo table to generic.list if vonTab has > 1 link to nachTab
                Dim idx As Integer = 0
                ReDim linkInfos(idx)
                Dim interlinkListe As String = ""
                linkInfos(idx) = GetSingleLinkInfo(vonTab, drv.Row, riVor, interlinkListe)

                If linkInfos(idx).Verbindung = DataTypes.ILink.LinkVerbindung.Interlink Then
                    If Not (AddLinklisteInterlink(linkInfos, interlinkListe, riVor)) Then
                        Return Nothing
                    End If
                End If
                If linkInfos Is Nothing Then
                    Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
                End If
                linkInfosList.Add(linkInfos)

            Next drv
        End If

        If linkInfosList Is Nothing Then
            Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
        End If
        Return linkInfosList
    End Function

    ''' <summary>Liefert einen einzelnen Link</summary>
    Private Function GetSingleLinkInfo(vonTab As String,
                                        dr As DataRow,
                                        ByRef riVor As Boolean,
                                        ByRef interlinkListe As String) As DataTypes.ILink.LinkInfo

        interlinkListe = ""
        Dim singleLink As DataTypes.ILink.LinkInfo
        Dim verbindung As DataTypes.ILink.LinkVerbindung
        Dim sVerb As String = DataTools.GetTrimmedRecValueS(dr, ColVerbindung)

        Try
            verbindung = CType([Enum].Parse(GetType(CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung), sVerb, True), DataTypes.ILink.LinkVerbindung)
        Catch ex As Exception
            Throw New InvalidExpressionException(String.Format(CynoDor.Resources.Resources.ERR_0041, sVerb, DataTypes.ILink.LinkVerbindung.OneToOne.ToString, DataTypes.ILink.LinkVerbindung.Interlink.ToString, DataTypes.ILink.LinkVerbindung.OneToMany.ToString, DataTypes.ILink.LinkVerbindung.ManyToOne.ToString, DataTypes.ILink.LinkVerbindung.MetaRelation.ToString, DataTypes.ILink.LinkVerbindung.Notation0n1n.ToString()))
        End Try

        If verbindung = DataTypes.ILink.LinkVerbindung.Interlink Then
            interlinkListe = DataTools.GetTrimmedRecValueS(dr, ColInterlink)
        End If

        If DataTools.GetTrimmedRecValueS(dr, ColTab1).IsEqual(vonTab, True) Then
            ' ParentTabelle  (meist 1:m)
            singleLink = New DataTypes.ILink.LinkInfo With {.Verbindung = verbindung, .Id = DataTools.GetRecValueI(dr, ColId), _
                                               .VonTab = DataTools.GetTrimmedRecValueS(dr, ColTab1), _
                                               .VonTabKey = DataTools.GetTrimmedRecValueS(dr, ColLink1), _
                                               .NachTab = DataTools.GetTrimmedRecValueS(dr, ColTab2), _
                                               .NachTabKey = DataTools.GetTrimmedRecValueS(dr, ColLink2), _
                                               .LinkTyp = DataTools.GetTrimmedRecValueS(dr, ColLinktyp), _
                                               .KeineLoeschWeitergabe = CBool(DataTools.GetTrimmedRecValueS(dr, ColKeineloeschweitergabe))}
            riVor = True
        ElseIf DataTools.GetTrimmedRecValueS(dr, ColTab2).IsEqual(vonTab, True) Then
            ' ChildTabelle  (meist m:1)

            singleLink = New DataTypes.ILink.LinkInfo With {.Verbindung = verbindung, .Id = DataTools.GetRecValueI(dr, ColId), _
                                               .VonTab = DataTools.GetTrimmedRecValueS(dr, ColTab2), _
                                               .VonTabKey = DataTools.GetTrimmedRecValueS(dr, ColLink2), _
                                               .NachTab = DataTools.GetTrimmedRecValueS(dr, ColTab1), _
                                               .NachTabKey = DataTools.GetTrimmedRecValueS(dr, ColLink1), _
                                               .LinkTyp = DataTools.GetTrimmedRecValueS(dr, ColLinktyp), _
                                               .KeineLoeschWeitergabe = True}
            riVor = False
        Else
            ' Abbruch Fehler; VonTab muß in der Fremdtabelle vorkommen
            Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0042, vonTab, dr("ID").ToString))
        End If

        If riVor = False Then
            ' bei germ. Notation : das Verhältnis bezieht sich auf die letztgenannte Tabelle 0zu1 nn zu mm
            If singleLink.Verbindung = DataTypes.ILink.LinkVerbindung.OneToMany Then
                singleLink.Verbindung = DataTypes.ILink.LinkVerbindung.ManyToOne
            ElseIf singleLink.Verbindung = DataTypes.ILink.LinkVerbindung.ManyToOne Then
                singleLink.Verbindung = DataTypes.ILink.LinkVerbindung.OneToMany
            End If
        End If

        Return singleLink
    End Function

    ''' <summary>Fügt die Zwischentabellen der Gcf Tabelle als weitere Links in die Link-Array ein</summary>
    Private Function AddLinklisteInterlink(ByRef lLinkInfo() As DataTypes.ILink.LinkInfo, interlinkListe As String, riVor As Boolean) As Boolean

        Dim idx As Integer
        Dim vonIdx As Integer
        Dim bisIdx As Integer
        Dim inc As Integer
        Dim riVConcat As Boolean

        Dim arInterlinks As String() = interlinkListe.Split(","c)
        If IsNothing(arInterlinks) Then
            Return False
        Else
            Dim bisInterLinkIdx As Integer = UBound(arInterlinks)
            Dim lastIdx As Integer = lLinkInfo.Length - 1
            Dim lLinkInfoBis As String = lLinkInfo(lastIdx).NachTab

            If riVor Then
                vonIdx = 0
                bisIdx = bisInterLinkIdx
                inc = 1
            Else
                vonIdx = bisInterLinkIdx
                bisIdx = 0
                inc = -1
            End If

            Dim lLinkInfoIdx As Integer = UBound(lLinkInfo) - 1
            Dim lLinkInfoVon As String = lLinkInfo(lLinkInfoIdx + 1).VonTab

            For idx = vonIdx To bisIdx Step inc

                Dim dv As DataView = New DataView(_dt)
                Dim rowFilter As String = "ID = " & arInterlinks(idx)
                dv.RowFilter = rowFilter
                Dim intralinkListe As String = ""
                Dim singleLinkInfo As DataTypes.ILink.LinkInfo = GetSingleLinkInfo(lLinkInfoVon, dv.Item(0).Row, riVConcat, intralinkListe)
                If IsNothing(singleLinkInfo) Then
                    Return False
                Else
                    lLinkInfoIdx += 1
                    ReDim Preserve lLinkInfo(lLinkInfoIdx)
                    lLinkInfo(lLinkInfoIdx) = singleLinkInfo
                    If singleLinkInfo.Verbindung = DataTypes.ILink.LinkVerbindung.Interlink Then
                        If Not (AddLinklisteInterlink(lLinkInfo, intralinkListe, riVConcat)) Then
                            Return False
                        End If
                        lLinkInfoIdx = UBound(lLinkInfo)
                    End If

                    lLinkInfoVon = lLinkInfo(lLinkInfoIdx).NachTab
                End If
            Next idx

            ' Überprüfung, ob die Link-Kette bei der Zieltabelle endet
            bisInterLinkIdx = UBound(lLinkInfo)
            If lLinkInfo(bisInterLinkIdx).NachTab <> lLinkInfoBis Then
                ' Abbruch Fehler; Link-Kette unterbrochen
                Dim sMsg As String = CynoDor.Resources.Resources.ERR_0043
                sMsg = String.Format(sMsg, lLinkInfoBis)
                Throw New Exception(sMsg)
            End If

        End If
        Return True
    End Function

End Class

''' <summary>CynoDor-Tabelle: ListValue</summary>
Public Class ListValue
    ''' <summary>Liefert die Tabelleninformationen für das Strukturtool</summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As DataTools.TableInfo = New DataTools.TableInfo
        tabInfo.TableName = ListValue.TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = ListValue.ColListId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = ListValue.ColSort, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = ListValue.ColValue, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = ListValue.ColText, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        Return tabInfo
    End Function

    ''' <summary> TableName of the table. </summary>
    Public Const TableName As String = "ListValue"

    ''' <summary> ColumnName of column 'ListID'. </summary>
    Public Const ColListId As String = "ListID"

    ''' <summary> ColumnName of column 'Sort'. </summary>
    Public Const ColSort As String = "Sort"

    ''' <summary> ColumnName of column 'Value'. </summary>
    Public Const ColValue As String = "Value"

    ''' <summary> ColumnName of column 'Text'. </summary>
    Public Const ColText As String = "Text"
End Class

''' <summary>CynoDor-Tabelle: MetaRelationen</summary>
Public Class MetaRelationen
    ''' <summary>Liefert die Tabelleninformationen für das Strukturtool</summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As DataTools.TableInfo = New DataTools.TableInfo
        tabInfo.TableName = MetaRelationen.TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = MetaRelationen.ColTable, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = MetaRelationen.ColKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = MetaRelationen.ColValue, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = False})
        Return tabInfo
    End Function

    ''' <summary> TableName of the table. </summary>
    Public Const TableName As String = "MetaRelationen"

    ''' <summary> ColumnName of column 'Table'. </summary>
    Public Const ColTable As String = "Table"

    ''' <summary> ColumnName of column 'Key'. </summary>
    Public Const ColKey As String = "Key"

    ''' <summary> ColumnName of column 'Value'. </summary>
    Public Const ColValue As String = "Value"

End Class

''' <summary>CynoDor-Tabelle: Search</summary>
Public Class Search
    ''' <summary>Liefert die Tabelleninformationen für das Strukturtool</summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As DataTools.TableInfo = New DataTools.TableInfo
        tabInfo.TableName = Search.TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Search.ColId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Search.ColResulttable, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = Search.ColDialogtext, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        Return tabInfo
    End Function

    ''' <summary> TableName of the table. </summary>
    Public Const TableName As String = "Search"

    ''' <summary> ColumnName of column 'ID'. </summary>
    Public Const ColId As String = "ID"

    ''' <summary> ColumnName of column 'ResultTable'. </summary>
    Public Const ColResulttable As String = "ResultTable"

    ''' <summary> ColumnName of column 'DialogText'. </summary>
    Public Const ColDialogtext As String = "DialogText"
End Class

''' <summary>CynoDor-Tabelle: SearchColumns</summary>
Public Class SearchColumns
    ''' <summary>Liefert die Tabelleninformationen für das Strukturtool</summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As DataTools.TableInfo = New DataTools.TableInfo
        tabInfo.TableName = SearchColumns.TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = SearchColumns.ColId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = SearchColumns.ColSearchID, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = SearchColumns.ColTable, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = SearchColumns.ColColumn, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = SearchColumns.ColAlias, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        Return tabInfo
    End Function

    ''' <summary> TableName of the table. </summary>
    Public Const TableName As String = "SearchColumns"

    ''' <summary> ColumnName of column 'ID'. </summary>
    Public Const ColId As String = "ID"

    ''' <summary> ColumnName of column 'SearchID'. </summary>
    Public Const ColSearchID As String = "SearchID"

    ''' <summary> ColumnName of column 'Table'. </summary>
    Public Const ColTable As String = "Table"

    ''' <summary> ColumnName of column 'Column'. </summary>
    Public Const ColColumn As String = "Column"

    ''' <summary> ColumnName of column 'Alias'. </summary>
    Public Const ColAlias As String = "Alias"

End Class

End Namespace
