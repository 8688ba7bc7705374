' Holds table and column name constants for several configuration tables, plus two lookup classes
' that each wrap a DataTable in one DataView. Gruppen and Relationen answer each query the same
' way. They set the view's RowFilter to the wanted id or name, read the first matching row, then
' clear the filter so the next call starts from the full table. Because every lookup changes the
' one shared view, calls on the same instance must not overlap. Name-based overloads in Gruppen
' turn the name into an id, or the id into a name, and delegate to the other overload.
Namespace Data.Tables.Pro
    ''' <remarks>
    ''' Used for Table Administration
    ''' </remarks>
    Public Class CfgMetaRelationen
        Public Const TableName As String = "CFG_METARELATIONEN"
        Public Const ColTable As String = "Table"
        Public Const ColKey As String = "Key"
        Public Const ColValue As String = "Value"
    End Class

    ''' <remarks>
    ''' Used for Table Administration
    ''' </remarks>
    Public Class CfgMultiEditor
        Public Const TableName As String = "cfg_Multieditor"
        Public Const ColBezug As String = "Bezug"
        Public Const ColBezugSpalte As String = "Bezug_Spalte"
        Public Const ColZiel As String = "Ziel"
        Public Const ColZielSpalte As String = "Ziel_Spalte"
        Public Const ColMenue As String = "Menü"
        Public Const ColKarte As String = "Karte"
        Public Const ColX As String = "x"
        Public Const ColY As String = "y"
        Public Const ColStatic As String = "Static"
        Public Const ColSpalte As String = "Spalte"
        Public Const ColTrenner As String = "Trenner"
        Public Const ColInfo As String = "Info"
        Public Const ColMasterprojekt As String = "Masterprojekt"
        Public Const ColMasterpfadID As String = "MasterPfad_ID"
        Public Const ColKarteityp As String = "KarteiTyp"
        Public Const ColSpalten As String = "Spalten"
        Public Const ColAutomenue As String = "Automenü"
        Public Const ColAutomenueID As String = "Automenü_ID"
        Public Const ColAutozeilenhoehe As String = "AutoZeilenhöhe"
        Public Const ColSpaltenverbinden As String = "SpaltenVerbinden"
        Public Const ColMinzoom As String = "MinZoom"
        Public Const ColSuchspalten As String = "Suchspalten"

    End Class

    ''' <summary>
    ''' Read-only lookup over a group table; the DataTable passed in must contain each column that
    ''' the called methods read.
    ''' </summary>
    Public Class Gruppen
        Public Const TableName As String = "Gruppen"
        Public Const ColID As String = "Gruppen_id"
        Public Const ColName As String = "Gruppenname"
        Public Const ColPathid As String = "Pfad_id"
        Public Const ColProgram As String = "Programm"
        Public Const ColGcfFile As String = "CFG_Datei"
        Public Const ColUserstatus As String = "UserStatus"
        Public Const ColItemid As String = "itemID"
        Public Const ColDefaultSearchid As String = "Default_SuchID"
        Public Const ColDocking As String = "Docking"

        ''' <summary>
        ''' Shared by every method: each lookup sets RowFilter for its own query and clears it again
        ''' afterwards, while the sort set in the constructor stays in place.
        ''' </summary>
        Private Property Dataview As DataView

        Public Sub New(ByVal dtGroup As DataTable)
            Me.Dataview = New DataView(dtGroup)
            ' Sorting by ColID lets GetGroupNames and GetGroupIDs walk the same unfiltered view in
            ' ascending id order, so index i in one array matches index i in the other.
            Me.Dataview.Sort = ColID
        End Sub

        Public Function GetDocking(ByVal grpName As String) As Int32
            ' An unknown name makes GetGroupID return 0, so the id lookup then searches for id 0
            ' and yields 0 unless a group with that id exists.
            GetDocking = GetDocking(GetGroupID(grpName))
        End Function

        Public Function GetDocking(ByVal grpID As Int32) As Int32
            Me.Dataview.RowFilter = "Gruppen_id=" & grpID
            ' No matching row or a DBNull Docking value leaves the function's default return value
            ' of 0.
            If Me.Dataview.Count > 0 AndAlso Not Dataview.Item(0).Row.IsNull(ColDocking) Then
                GetDocking = CInt(Me.Dataview.Item(0).Row.Item(ColDocking))
            End If
            Me.Dataview.RowFilter = ""
        End Function

        Public Function GetDefaultSearchID(ByVal grpName As String) As Int32
            GetDefaultSearchID = GetDefaultSearchID(GetGroupID(grpName))
        End Function

        Public Function GetDefaultSearchID(ByVal grpID As Int32) As Int32
            Me.Dataview.RowFilter = "Gruppen_id=" & grpID
            If Me.Dataview.Count > 0 Then
                ' A DBNull default search id falls through to the default return value of 0, the
                ' same as an unknown id.
                If Not IsDBNull(Me.Dataview.Item(0).Row.Item(ColDefaultSearchid)) Then
                    GetDefaultSearchID = CInt(Me.Dataview.Item(0).Row.Item(ColDefaultSearchid))
                End If
            End If
            Me.Dataview.RowFilter = ""
        End Function

        Public Function GetGroupName(ByVal grpID As Int32) As String
            GetGroupName = Nothing
            Me.Dataview.RowFilter = "Gruppen_id=" & grpID
            ' Exactly one match is required; zero rows or several rows with the same id give
            ' Nothing.
            If Me.Dataview.Count = 1 Then
                GetGroupName = Me.Dataview.Item(0).Row.Item(ColName).ToString
            End If
            Me.Dataview.RowFilter = ""
        End Function

        Public Function GetGroupID(ByVal grpName As String) As Int32
            ' The name goes through HQ before it is joined into the filter expression.
            Me.Dataview.RowFilter = "Gruppenname=" & CynoDor.Data.ADO.Tools.HQ(grpName)
            ' Zero matches or a duplicated group name both return 0.
            If Me.Dataview.Count = 1 Then
                GetGroupID = CInt(Me.Dataview.Item(0).Row.Item(ColID))
            End If
            Me.Dataview.RowFilter = ""
        End Function

        Public Function IsGroup(ByVal grpName As String) As Boolean
            Return IsGroup(GetGroupID(grpName))
        End Function

        Public Function IsGroup(ByVal grpID As Int32) As Boolean
            Me.Dataview.RowFilter = "Gruppen_id=" & grpID
            ' For the name overload this is True only when the name resolves to an existing id; an
            ' unknown name becomes id 0, so it is True only if a group with id 0 exists.
            If Me.Dataview.Count > 0 Then
                IsGroup = True
            End If
            Me.Dataview.RowFilter = ""
        End Function

        Public Function GetGroupNames() As String()
            Dim i As Integer
            Me.Dataview.RowFilter = ""
            ' On an empty table Count - 1 is -1, and ReDim to -1 produces a zero-length array
            ' rather than Nothing.
            ReDim GetGroupNames(Me.Dataview.Count - 1)
            For i = 0 To Me.Dataview.Count - 1
                GetGroupNames(i) = Me.Dataview.Item(i).Row.Item(ColName).ToString
            Next
        End Function

        Public Function GetGroupIDs() As Int32()
            Dim i As Integer
            Me.Dataview.RowFilter = ""
            ReDim GetGroupIDs(Me.Dataview.Count - 1)
            For i = 0 To Me.Dataview.Count - 1
                GetGroupIDs(i) = CInt(Me.Dataview.Item(i).Row.Item(ColID))
            Next
        End Function

        Public Function GetGCFFile(ByVal grpID As Int32) As String
            ' GetGCFFile, GetMBXName and GetUserStatus all finish with a lookup by name, so an id
            ' whose name appears on two rows finds no value.
            Dim grpName As String = GetGroupName(grpID)
            Return GetGCFFile(grpName)
        End Function

        Public Function GetGCFFile(ByVal grpName As String) As String
            Return GetStringValue(grpName, ColGcfFile)
        End Function

        Public Function GetMBXName(ByVal grpID As Int32) As String
            Dim grpName As String = GetGroupName(grpID)
            Return GetMBXName(grpName)
        End Function

        Public Function GetMBXName(ByVal grpName As String) As String
            Return GetStringValue(grpName, ColProgram)
        End Function

        Public Function GetUserStatus(ByVal grpID As Int32) As Int32
            Dim grpName As String = GetGroupName(grpID)
            Return GetUserStatus(grpName)
        End Function

        Public Function GetUserStatus(ByVal grpName As String) As Int32
            Return GetIntValue(grpName, ColUserstatus)
        End Function

        ''' <summary>
        ''' Returns Nothing unless exactly one row carries the group name; the caller chooses the
        ''' column, for example ColGcfFile or ColProgram.
        ''' </summary>
        Private Function GetStringValue(ByVal groupName As String, ByVal columnName As String) As String
            GetStringValue = Nothing
            Dim rowFilter As String = "Gruppenname=" & CynoDor.Data.ADO.Tools.HQ(groupName)
            Me.Dataview.RowFilter = rowFilter
            If Me.Dataview.Count = 1 Then
                GetStringValue = DataTools.GetTrimmedRecValueS(Me.Dataview.Item(0).Row, columnName)
            End If
            Me.Dataview.RowFilter = ""
        End Function

        ''' <summary>
        ''' Same lookup as GetStringValue, but returns 0 when the name is missing or duplicated.
        ''' </summary>
        Private Function GetIntValue(ByVal groupName As String, ByVal columnName As String) As Int32
            GetIntValue = 0
            Dim rowFilter As String = "Gruppenname=" & CynoDor.Data.ADO.Tools.HQ(groupName)
            Me.Dataview.RowFilter = rowFilter
            If Me.Dataview.Count = 1 Then
                GetIntValue = DataTools.GetRecValueI(Me.Dataview.Item(0).Row, columnName)
            End If
            Me.Dataview.RowFilter = ""
        End Function

    End Class

    ''' <summary>
    ''' Looks up relation rows by table name; unlike Gruppen, its view is unsorted and a failed
    ''' lookup throws instead of returning a default.
    ''' </summary>
    Public Class Relationen

        Public Const TableName As String = "relationen"
        Public Const ColGruppenID As String = "Gruppen_id"
        Private Const ColID As String = "id"
        Private Const ColPfadID As String = "Pfad_id"
        Private Const ColRelation As String = "Relation"
        Public Const ColTabelle As String = "Tabelle"
        Public Const ColTableId As String = "Table_ID"
        Public Const ColDataBasePathId As String = "DataBasePathID"

        Public Enum RelType
            Mappable
            Data
            All
        End Enum

        Private Property DataView As DataView

        ''' <summary>
        ''' GetRelation fills Name, PfadID, RelativePath and GrpId; AbsolutePath is not set by any
        ''' method here.
        ''' </summary>
        Public Structure RelationStruct
            Dim Name As String
            Dim PfadID As Int32
            Dim RelativePath As String
            Dim AbsolutePath As String
            Dim GrpId As Int32
        End Structure

        Public Sub New(ByVal dtRelationen As DataTable)
            DataView = New DataView(dtRelationen)
        End Sub

        Public Function GetRelation(ByVal tableName As String) As RelationStruct
            GetRelation = New RelationStruct
            Dim rowFilter As String = "Tabelle=" & CynoDor.Data.ADO.Tools.HQ(tableName)
            DataView.RowFilter = rowFilter
            ' Exactly one row must match the table name; zero or several matches throw a
            ' WarningException whose resource message is formatted with the table name.
            If DataView.Count = 1 Then
                ' Name is read through the DataRowView indexer, while the other fields are read
                ' through the underlying Row; both reach the same row.
                GetRelation.Name = DataView.Item(0).Item(ColTabelle).ToString
                GetRelation.PfadID = CInt(DataView.Item(0).Row.Item(ColPfadID))
                GetRelation.RelativePath = DataView.Item(0).Row.Item(ColRelation).ToString
                GetRelation.GrpId = CInt(DataView.Item(0).Row.Item(ColGruppenID))
            Else
                Throw New CynoDor.Shared.Error.WarningException(String.Format(CynoDor.Resources.Resources.DLG_0255, tableName))
            End If
            DataView.RowFilter = ""
        End Function

        ''' <summary>
        ''' Builds one struct for each row the view currently shows, so the result depends on
        ''' whatever RowFilter is set when it runs; GrpId is not filled here.
        ''' </summary>
        Private Function GetRelationenFromDataView() As List(Of RelationStruct)
            GetRelationenFromDataView = New List(Of RelationStruct)
            Dim i As Integer
            For i = 0 To DataView.Count - 1
                Dim dtrelation As RelationStruct = New RelationStruct
                dtrelation.Name = DataView.Item(i).Item(ColTabelle).ToString
                dtrelation.PfadID = CInt(DataView.Item(i).Row.Item(ColPfadID))
                dtrelation.RelativePath = DataView.Item(i).Row.Item(ColRelation).ToString
                GetRelationenFromDataView.Add(dtrelation)
            Next

        End Function

    End Class

End Namespace
