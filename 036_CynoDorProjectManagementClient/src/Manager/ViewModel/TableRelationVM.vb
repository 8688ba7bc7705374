' Backs an edit form for one relation between two tables: it holds the source and destination
' tables, their join columns, the link type and the sort order, and keeps these choices consistent
' as the user changes any of them. Each property setter cascades into the others: a table change
' resets columns and type, and a graphical column forces a spatial type or the reverse. Setters
' also rebuild the lazy column lists and clear the cached IsValid, so the next read runs Validate
' again. Edits follow IEditableObject: BeginEdit takes a snapshot, CancelEdit restores it, and
' EndEdit validates, writes into the TableRelation model, saves through TableRelationBL and
' reloads.
Imports System.Runtime.CompilerServices
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.Data.Model
Imports CynoDor.Project.Management.Shared.Types.Search
Imports CynoDor.Shared.Error
Imports Message = CynoDor.Project.Management.Client.Fehler.Message
Imports CynoDor.SharedUI.Features
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Manager.BL
Imports CynoDor.Project.ManagementData

Namespace Manager.ViewModel


''' <summary>
''' Edit Form
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class TableRelationVM
    Inherits ViewModelBase
    Implements System.ComponentModel.IEditableObject

#Region "IEditableObject"
    ''' <summary>
    ''' Snapshot of the editable values, taken by BeginEdit and read back only by CancelEdit. The
    ''' references are stored, not copies of the objects, so restoring depends on the setters having
    ''' replaced objects rather than changed them in place.
    ''' </summary>
    Private _bakSourceTable As TableTreeViewItem
    Private _bakDestinationTable As TableTreeViewItem
    Private _bakSourceColumn As ColumnInfo
    Private _bakDestinationColumn As ColumnInfo
    Private _bakRelationType As LinkTypeVM
    Private _bakSort As SortVM

    ''' <summary>
    ''' Takes the snapshot only on the first call. Further BeginEdit calls while IsEdit is still
    ''' True keep the original values, so a later cancel returns to the state from before the first
    ''' call.
    ''' </summary>
    Private Sub StartEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
        If Not IsEdit Then
            IsEdit = True
            _bakSourceTable = SourceTable
            _bakSourceColumn = SourceColumn
            _bakDestinationTable = DestinationTable
            _bakDestinationColumn = DestinationColumn
            _bakRelationType = RelationType
            _bakSort = Sort
        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless an edit is open. IsEdit is cleared before the values are put back, so
    ''' the restore runs with the view model already out of edit mode.
    ''' </summary>
    Private Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
        If IsEdit Then
            IsEdit = False
            SourceTable.SetIfNotEqualAndNotNull(_bakSourceTable)
            SourceColumn.SetIfNotEqual(_bakSourceColumn)
            DestinationTable.SetIfNotEqualAndNotNull(_bakDestinationTable)
            DestinationColumn.SetIfNotEqual(_bakDestinationColumn)
            RelationType.SetIfNotEqualAndNotNull(_bakRelationType)
            Sort.SetIfNotEqual(_bakSort)
        End If

    End Sub

    ''' <summary>
    ''' When Validate fails, the method changes nothing: IsEdit stays True, ErrorMessage holds the
    ''' reasons, and the model is left untouched.
    ''' </summary>
    Private Sub CommitEdit() Implements System.ComponentModel.IEditableObject.EndEdit
        If Validate() Then
            Dim somethingChanged As Boolean = False
            ' Both table comparisons only detect a change and do not write to the model. The new
            ' tables are handed separately to SaveTableRelationChanges below.
            somethingChanged = somethingChanged Or Not Object.Equals(_tableRelation.SourceTable, _sourceTable.Table)
            somethingChanged = somethingChanged Or Not Object.Equals(_tableRelation.DestinationTable, _destinationTable.Table)
            ' Uses Or rather than OrElse, so every SetIfNotEqual call runs and each column, type
            ' and sort value is copied into the model even after a change has already been found.
            somethingChanged = (somethingChanged Or _tableRelation.SourceColumn.SetIfNotEqual(Me._sourceColumn.Name) _
                      Or _tableRelation.DestinationColumn.SetIfNotEqual(Me._destinationColumn.Name) _
                      Or _tableRelation.RelationType.SetIfNotEqualAndNotNull(Me._relationType.Name) _
                      Or _tableRelation.Sort.SetIfNotEqual(Me._sort.Sort))

            ' The warning applies when MultiSQL macros exist and the new link type is graphical,
            ' meaning neither SINGLE_VALUE nor SELF_REFERENCING. Otherwise the info message
            ' appears only when at least two macros of any kind use this relation.
            If somethingChanged Then  'Relation changed --> Update
                'Check for MultiSQL
                If GetMultiSqlCount() > 0 And _
                        (Not RelationType.Link.Equals(LinkType.SINGLE_VALUE) AndAlso _
                        Not RelationType.Link.Equals(LinkType.SELF_REFERENCING)) Then
                    Message.Show(New WarningException("Durch die graphische Verknüpfung funktionieren die betroffenen MultiSQL-Makros nicht mehr!"))
                ElseIf GetMacroCount() > 1 Then
                    Message.Show(New InfoException("Von dieser Änderung sind mehrere Makros betroffen!"))
                End If
                ' After saving, the model is loaded again by TableRelationId. Setting
                ' TableRelation rebuilds all backing fields directly, without the cascading
                ' setters, and resets IsValid.
                Dim tabRelationBL As New TableRelationBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
                tabRelationBL.SaveTableRelationChanges(_tableRelation, _sourceTable.Table, _destinationTable.Table)
                'Neu Laden, sonst stimmt die ID nicht
                TableRelation = tabRelationBL.GetTableRelation(TableRelationId, TableRelationLoadingOptions.RelationOnly)
            End If

            ' Reached only on a successful validation, whether or not anything changed.
            IsEdit = False
        Else
        End If
    End Sub

    ''' <summary>
    ''' Nur für ein EndEdit innerhalb der VM!
    ''' </summary>
    ''' <remarks>
    ''' Die internen Edits am ReadModel beeinflussen den EndEdit Status, 
    ''' deshalb kann .EndEdit auf ViewModel nicht immer aufgerufen werden (Cancel würde EndEdit auslösen).
    ''' Deshalb muss geprüft werden ob ViewModel noch im EditMode ist, wenn eine interne Änderung 
    ''' am ReadModel vorgenommen wurde.
    ''' </remarks>
    Sub EndEdit()
        ' Reads IsEdit before forwarding, because the interface EndEdit clears it only on success,
        ' and a caller outside edit mode must not trigger a save.
        Dim edit As Boolean = IsEdit
        If edit Then
            DirectCast(Me, System.ComponentModel.IEditableObject).EndEdit()
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Its HasGraphicTypes flag controls whether geometry or "&lt;Object&gt;" entries appear in the
    ''' column lists and whether the four graphical link types are offered in RelationTypeList.
    ''' </summary>
    Public Property RelationTypeFilter As New RelationTypeFilterCollection

    ''' <summary>
    ''' The relation is assigned through the property setter, so a Nothing argument is replaced by a
    ''' new empty TableRelation and every derived field is initialised.
    ''' </summary>
    Public Sub New(ByRef relation As TableRelation)
        TableRelation = relation
        IsReadonly = False
        LoadOtherChildren = True
    End Sub

    ''' <summary>
    ''' Pseudo column used in place of a real geometry column on mappable tables that are not
    ''' database tables. The setters and graphical validation recognise it by equality or by its
    ''' name.
    ''' </summary>
    Private ReadOnly _objectColumn As New ColumnInfo With _
                                {.Name = "<Object>", _
                                .DataType = "Grafik", _
                                .NetType = (New GeomType).GetType.FullName}
    ''' <summary>
    ''' Placeholder with an empty name, inserted at index 0 of every column list. The "empty column"
    ''' checks reject it, and null column assignments are turned into it.
    ''' </summary>
    Private ReadOnly _chooseColumn As New ColumnInfo With
             {.Name = "",
              .DataType = "Bitte wählen Sie eine Spalte aus"}


#Region "Properties"

    Private _tableRelation As TableRelation
    Public Property TableRelation As TableRelation
        Get
            Return _tableRelation
        End Get
        Private Set(ByVal value As TableRelation)
            If ObjectExtensions.IsNull(value) Then
                value = New TableRelation
            End If
            _tableRelation = value
            TableRelationId = _tableRelation.TableRelationID
            _sourceTable = If(_tableRelation.SourceTable.IsNotNull, New TableTreeViewItem With {.Table = _tableRelation.SourceTable}, Nothing)
            _destinationTable = If(_tableRelation.DestinationTable.IsNotNull, New TableTreeViewItem With {.Table = _tableRelation.DestinationTable}, Nothing)
            ' A stored column name is matched case-insensitively against the list. If no entry
            ' matches, FirstOrDefault yields Nothing, while an empty stored name selects the
            ' placeholder.
            _sourceColumn = If(_tableRelation.SourceColumn.IsNotEmpty, SourceColumnList.Where(Function(ci) ci.Name.IsEqual(_tableRelation.SourceColumn, True)).FirstOrDefault, _chooseColumn)
            _destinationColumn = If(_tableRelation.DestinationColumn.IsNotEmpty, DestinationColumnList.Where(Function(ci) ci.Name.IsEqual(_tableRelation.DestinationColumn, True)).FirstOrDefault, _chooseColumn)
            _relationType = New LinkTypeVM(_tableRelation.RelationType)
            _sort = New SortVM(_tableRelation.Sort)
            ' Resets the cached macro text so HasMacroMessage builds it again for the newly loaded
            ' relation.
            _hasMacro = _tableRelation.Macro.Count > 0
            _hasMacroMessage = ""
            RaisePropertyChanged("TableRelation")
            RaisePropertyChanged("SourceTable")
            RaisePropertyChanged("SourceColumn")
            RaisePropertyChanged("DestinationTable")
            RaisePropertyChanged("DestinationColumn")
            RaisePropertyChanged("RelationType")
            RaisePropertyChanged("Sort")
            ' Clearing IsValid forces the next read of IsValid to run Validate, which includes a
            ' data-store query.
            IsValid = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Root Tables
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TableRootItems As System.Collections.ObjectModel.ObservableCollection(Of BaseGroupTreeViewItem)
        Get
            Return _TableRootItems
        End Get
        Set(ByVal value As System.Collections.ObjectModel.ObservableCollection(Of BaseGroupTreeViewItem))
            _TableRootItems = value
            RaisePropertyChanged("TableRootItems")
        End Set
    End Property
    Private _TableRootItems As System.Collections.ObjectModel.ObservableCollection(Of BaseGroupTreeViewItem)
    ''' <summary>
    ''' Not read or written anywhere else in this class.
    ''' </summary>
    Public Property LoadedGroups As List(Of Group)

    Public Property TableRelationId As Guid

    Private _sourceTable As TableTreeViewItem
    Public Property SourceTable As TableTreeViewItem
        Get
            Return _sourceTable
        End Get
        Set(ByVal value As TableTreeViewItem)
            ' In read-only mode the whole setter is skipped, including the change notifications,
            ' so a bound control that has already changed will not be corrected.
            If Not IsReadonly Then
                If _sourceTable.SetIfNotEqual(value) Then
                    'Löschen der Columns, wegen Mappable.
                    SourceColumnList = Nothing
                    If SourceTable.IsNotNull Then
                        'Wechsel auf Default, bei gleicher Tabelle
                        If SourceTable.Equals(DestinationTable) Then
                            RelationType = New LinkTypeVM(LinkType.SELF_REFERENCING)
                        ElseIf RelationType.Equals(New LinkTypeVM(LinkType.SELF_REFERENCING)) Then
                            RelationType = New LinkTypeVM(LinkType.SINGLE_VALUE)
                            SourceColumnList = Nothing
                        ElseIf RelationType.IsGraphical Then
                            If (Not SourceTable.IsMappable OrElse Not DestinationTable.IsMappable) Then
                                RelationType = New LinkTypeVM(LinkType.SINGLE_VALUE)
                            End If
                        End If
                        ' After any real table change, the source column is preselected as the new
                        ' table's primary key, which in turn runs the SourceColumn setter's
                        ' cascade.
                        SourceColumn = SourceTable.Table.PrimaryKeyColumnInfo
                    End If
                End If
                'Always: Wenn eine neue Zieltabelle geändert wurde.
                RaisePropertyChanged("RelationTypeList")
                RaisePropertyChanged("SourceTable")
                IsValid = Nothing
            End If
        End Set
    End Property

    Private _destinationTable As TableTreeViewItem
    Public Property DestinationTable As TableTreeViewItem
        Get
            Return _destinationTable
        End Get
        Set(ByVal value As TableTreeViewItem)
            ' Mirrors the SourceTable setter. In addition, when the tables differ, it tries to
            ' preselect a matching destination column.
            If Not IsReadonly Then
                If _destinationTable.SetIfNotEqual(value) Then
                    'Löschen der Columns, wegen Mappable.
                    DestinationColumnList = Nothing
                    If DestinationTable.IsNotNull Then
                        'Wechsel auf Default, bei gleicher Tabelle
                        If DestinationTable.Equals(SourceTable) Then
                            RelationType = New LinkTypeVM(LinkType.SELF_REFERENCING)
                        Else
                            If RelationType.Equals(New LinkTypeVM(LinkType.SELF_REFERENCING)) Then
                                RelationType = New LinkTypeVM(LinkType.SINGLE_VALUE)
                                SourceColumnList = Nothing
                            ElseIf RelationType.IsGraphical Then
                                If (Not SourceTable.IsMappable OrElse Not DestinationTable.IsMappable) Then
                                    RelationType = New LinkTypeVM(LinkType.SINGLE_VALUE)
                                End If
                            End If
                            ' When the new destination list contains an entry equal to the
                            ' current, non-empty source column, that entry is preselected as the
                            ' destination column. Otherwise the destination shows the placeholder.
                            If SourceColumn.Name.IsNotEmpty AndAlso DestinationColumnList.Contains(SourceColumn) Then
                                DestinationColumn.SetIfNotEqual(SourceColumn)
                            Else
                                DestinationColumn.SetIfNotEqual(_chooseColumn)
                            End If
                        End If
                    End If
                End If
                'Always: Wenn eine neue Zieltabelle geändert wurde.
                RaisePropertyChanged("RelationTypeList")
                RaisePropertyChanged("DestinationTable")
                IsValid = Nothing
            End If
        End Set
    End Property

    Private _sourceColumn As ColumnInfo
    Public Property SourceColumn As ColumnInfo
        Get
            Return _sourceColumn
        End Get
        Set(ByVal value As ColumnInfo)
            ' A null value is turned into the placeholder, so _sourceColumn is never left as
            ' Nothing by this setter.
            If ObjectExtensions.IsNull(value) Then value = _chooseColumn
            If Not IsReadonly Then
                ' Uses And rather than AndAlso, so the value is stored even when SourceTable is
                ' null. The cascade below then runs only when a source table is present.
                If _sourceColumn.SetIfNotEqual(value) And SourceTable.IsNotNull Then
                    'Object <--> LT
                    If Not RelationType.Link.Equals(LinkType.SELF_REFERENCING) Then
                        ' Because AndAlso binds more tightly than Or, picking "<Object>" always
                        ' counts as graphical. A real spatial column counts only when both tables
                        ' are present and mappable.
                        If _
                            value.Equals(_objectColumn) Or
                            value.IsUsedSpatial AndAlso SourceTable.IsNotNull AndAlso SourceTable.IsMappable AndAlso
                            DestinationTable.IsNotNull _
                            AndAlso DestinationTable.IsMappable Then
                            ' A graphical source pairs with the destination's geometry column for
                            ' a database table, or with "<Object>" otherwise. A non-graphical type
                            ' is then lifted to SPATIAL2.
                            If DestinationTable.IsDbTable Then
                                DestinationColumn.SetIfNotEqual(DestinationTable.GeometryColumn)
                            Else
                                DestinationColumn.SetIfNotEqual(_objectColumn)
                            End If
                            If Not RelationType.IsGraphical Then
                                RelationType = New LinkTypeVM(LinkType.SPATIAL2)
                            End If
                        Else
                            ' Choosing an ordinary column drops a graphical or empty type back to
                            ' SINGLE_VALUE.
                            If RelationType.IsGraphical OrElse RelationType.IsEmpty Then
                                RelationType = New LinkTypeVM(LinkType.SINGLE_VALUE)
                            End If
                            If DestinationTable.IsNotNull Then
                                'Destination Liste durchgehen wenn die Source = Destination
                                If DestinationColumnList.Where(Function(t) t.Name = _sourceColumn.Name).Any AndAlso _
                                    Not value.Equals(_chooseColumn) Then
                                    DestinationColumn.SetIfNotEqual(value)
                                End If
                            End If
                        End If
                    End If
                End If
                RaisePropertyChanged("SourceColumn")
                IsValid = Nothing
            End If
        End Set
    End Property

    Private _destinationColumn As ColumnInfo
    Public Property DestinationColumn As ColumnInfo
        Get
            Return _destinationColumn
        End Get
        Set(ByVal value As ColumnInfo)
            ' The same rules as SourceColumn, seen from the other side. A graphical destination
            ' column moves the source column to its geometry column or to "<Object>". An ordinary
            ' column downgrades a graphical type, except for SELF_REFERENCING.
            If value.IsNull Then value = _chooseColumn

            If Not IsReadonly Then
                If _destinationColumn.SetIfNotEqual(value) AndAlso value.IsNotNull Then
                    'Object <--> LT
                    If _
                        value.Equals(_objectColumn) Or
                        value.IsUsedSpatial AndAlso SourceTable.IsNotNull AndAlso SourceTable.IsMappable AndAlso
                        DestinationTable.IsNotNull _
                        AndAlso DestinationTable.IsMappable Then
                        If SourceTable.IsDbTable Then
                            SourceColumn.SetIfNotEqual(SourceTable.GeometryColumn)
                        Else
                            SourceColumn.SetIfNotEqual(_objectColumn)
                        End If
                        If Not RelationType.IsGraphical Then
                            RelationType = New LinkTypeVM(LinkType.SPATIAL2)
                        End If
                    ElseIf Not RelationType.Link.Equals(LinkType.SELF_REFERENCING) Then
                        If RelationType.IsGraphical Then
                            RelationType = New LinkTypeVM(LinkType.SINGLE_VALUE)
                        End If
                    End If
                End If
                ' SourceColumn is announced as well, because the graphical branch may have
                ' replaced it.
                RaisePropertyChanged("SourceColumn")
                RaisePropertyChanged("DestinationColumn")
                IsValid = Nothing
            End If

        End Set
    End Property

    Private _relationType As LinkTypeVM
    Public Property RelationType As LinkTypeVM
        Get
            Return _relationType
        End Get
        Set(ByVal value As LinkTypeVM)
            ' A null type falls back to the first type offered. That is SELF_REFERENCING for
            ' identical tables, SINGLE_VALUE otherwise, and Nothing when neither table is set.
            If value.IsNull Then value = RelationTypeList.FirstOrDefault

            If Not IsReadonly Then
                If _relationType.SetIfNotEqual(value) Then
                    ' A graphical type moves the source column to the geometry column only for a
                    ' mappable database table, and otherwise to "<Object>". The destination column
                    ' is adjusted only when the destination table is mappable.
                    If value.IsGraphical Then
                        If SourceTable.IsDbTable And SourceTable.IsMappable Then
                            Me.SourceColumn.SetIfNotEqual(SourceTable.GeometryColumn)
                        Else
                            Me.SourceColumn.SetIfNotEqual(_objectColumn)
                        End If
                        'Wenn eine Tabelle geändert wird -> Spalten aktualisieren
                        If DestinationTable.IsMappable Then
                            If DestinationTable.IsDbTable Then
                                Me.DestinationColumn.SetIfNotEqual(DestinationTable.GeometryColumn)
                            Else
                                Me.DestinationColumn.SetIfNotEqual(_objectColumn)
                            End If
                        End If
                    ElseIf value.Link.Equals(LinkType.SINGLE_VALUE) Then
                        'Spalten auf Default setzen
                        If SourceColumn.IsNotNull AndAlso
                            (SourceColumn.Equals(_objectColumn.Name) Or SourceColumn.IsUsedSpatial) Then
                            Me.SourceColumn = New ColumnInfo With {.Name = SourceTable.PrimaryKey}
                        End If
                        If DestinationColumn.IsNotNull AndAlso
                            (DestinationColumn.Equals(_objectColumn.Name) Or DestinationColumn.IsUsedSpatial) Then
                            Me.DestinationColumn.SetIfNotEqual(_chooseColumn)
                        End If
                    ElseIf value.Link.Equals(LinkType.SELF_REFERENCING) Then
                        'Columns auf Default setzen und SourceColumnList refresh auf alle gesetzt
                        If SourceColumn.IsNotNull AndAlso SourceColumn.Equals(_objectColumn.Name) Then
                            Me.SourceColumn = SourceTable.Table.PrimaryKeyColumnInfo
                        End If
                        Me.DestinationColumn.SetIfNotEqual(_chooseColumn)
                        Me.SourceColumnList = Nothing
                    End If
                End If
                ' The editable flags are announced because DestinationColumnEditable depends on
                ' the type.
                RaisePropertyChanged("RelationType")
                RaisePropertyChanged("SourceColumnEditable")
                RaisePropertyChanged("DestinationTableEditable")
                RaisePropertyChanged("DestinationColumnEditable")
                RaisePropertyChanged("SourceColumn")
                RaisePropertyChanged("DestinationColumn")
                IsValid = Nothing
            End If
        End Set
    End Property

    Private _sort As SortVM
    Public Property Sort As SortVM
        Get
            Return _sort
        End Get
        Set(ByVal value As SortVM)
            ' Unlike the other setters, this one does not reset IsValid, since Validate does not
            ' look at the sort order.
            If Not IsReadonly Then
                _sort = value
                RaisePropertyChanged("Sort")
            End If
        End Set
    End Property

    Public Property SortEdit As String
        Get
            ' Shows the sort number, or an empty text when it has none, for a text box binding.
            Return IIf(_sort.Sort.HasValue, _sort.Sort, "")
        End Get
        Set(ByVal value As String)
            If Not IsReadonly Then
                ' Only an empty text (which clears the sort) or a positive whole number is
                ' accepted. For example, "5" stores 5, while "0", "-3" or "abc" leave the old
                ' value in place. Both properties are announced either way, so the box shows the
                ' stored value again.
                If value.IsEmpty Then
                    _sort.Sort = Nothing
                ElseIf value.IsNumeric AndAlso (value.ConvertTo(Of Int32)(0) > 0) Then
                    _sort.Sort = value.ConvertTo(Of Int32)(0)
                End If
                RaisePropertyChanged("Sort")
                RaisePropertyChanged("SortEdit")
            End If
        End Set
    End Property
#End Region

    Private _sourceColumnList As List(Of ColumnInfo)
    Public Property SourceColumnList As List(Of ColumnInfo)
        Get
            ' The list is built on the first read after being set to Nothing. Table and type
            ' setters clear it to force a rebuild.
            If _sourceColumnList.IsNull Then
                _sourceColumnList = GetSourceColumnList()
            End If
            Return _sourceColumnList
        End Get
        Set(ByVal value As List(Of ColumnInfo))
            _sourceColumnList = value
            RaisePropertyChanged("SourceColumnList")
        End Set
    End Property
    ''' <summary>
    ''' Example: a mappable database table with columns Id, Name and Geom, where Geom is the
    ''' geometry column and graphics are allowed, gives [placeholder, Geom, Id, Name]. Without
    ''' graphics, or under SELF_REFERENCING, Geom is removed.
    ''' </summary>
    Private Function GetSourceColumnList() As List(Of ColumnInfo)
        If SourceTable.IsNull Then
            Return New List(Of ColumnInfo)
        End If
        Dim columnList As List(Of ColumnInfo) = SourceTable.ColumnInfos.ToList()

        columnList.Insert(0, _chooseColumn)

        If SourceTable.IsMappable AndAlso RelationTypeFilter.HasGraphicTypes AndAlso
            (RelationType.IsNull OrElse Not RelationType.Equals(New LinkTypeVM(LinkType.SELF_REFERENCING))) Then
            If Not SourceTable.IsDbTable Then
                columnList.Insert(1, _objectColumn)
            Else
                Dim geoColumn As ColumnInfo = SourceTable.GeometryColumn
                If geoColumn.IsNotNull Then
                    columnList.Remove(geoColumn)
                    columnList.Insert(1, geoColumn)
                End If
            End If
        Else
            columnList.Remove(SourceTable.GeometryColumn)
        End If

        Return columnList
    End Function

    Private _destinationColumnList As List(Of ColumnInfo)
    Public Property DestinationColumnList As List(Of ColumnInfo)
        Get
            If _destinationColumnList.IsNull Then
                _destinationColumnList = GetDestinationColumnList()
            End If
            Return _destinationColumnList
        End Get
        Set(ByVal value As List(Of ColumnInfo))
            _destinationColumnList = value
            RaisePropertyChanged("DestinationColumnList")
        End Set
    End Property
    ''' <summary>
    ''' Same construction as GetSourceColumnList, but without the SELF_REFERENCING exclusion, so
    ''' graphical entries depend only on mappability and the filter.
    ''' </summary>
    Private Function GetDestinationColumnList() As List(Of ColumnInfo)
        If DestinationTable.IsNull Then
            Return New List(Of ColumnInfo)
        End If
        Dim columnList As List(Of ColumnInfo) = DestinationTable.ColumnInfos.ToList()
        columnList.Insert(0, _chooseColumn)

        If DestinationTable.IsMappable AndAlso RelationTypeFilter.HasGraphicTypes Then
            If Not DestinationTable.IsDbTable Then
                columnList.Insert(1, _objectColumn)
            Else
                Dim geoColumn As ColumnInfo = DestinationTable.GeometryColumn
                If geoColumn.IsNotNull Then
                    columnList.Remove(geoColumn)
                    columnList.Insert(1, geoColumn)
                End If
            End If
        Else
            columnList.Remove(DestinationTable.GeometryColumn)
        End If

        Return columnList
    End Function

#Region "Errorhandling"
    ''' <summary>
    ''' Built again on every read. Identical tables offer only SELF_REFERENCING. Different tables
    ''' offer SINGLE_VALUE first, plus SPATIAL2, SPATIAL, POLYGON and POLYGON_REVERSE when both
    ''' tables are mappable and the filter allows graphics. With no tables set, the list is empty.
    ''' </summary>
    Public ReadOnly Property RelationTypeList As IEnumerable(Of LinkTypeVM)
        Get
            Dim typeList As New List(Of LinkTypeVM)
            If SourceTable.IsNull AndAlso DestinationTable.IsNull Then
                Return typeList
            End If
            With typeList
                If SourceTable.IsNotNull AndAlso SourceTable.Equals(DestinationTable) Then
                    .Add(New LinkTypeVM(LinkType.SELF_REFERENCING))
                Else
                    'automatischer standardtyp von mir
                    .Insert(0, New LinkTypeVM(LinkType.SINGLE_VALUE))
                    If SourceTable.IsNotNull AndAlso SourceTable.IsMappable AndAlso RelationTypeFilter.HasGraphicTypes AndAlso DestinationTable.IsNotNull AndAlso DestinationTable.IsMappable Then
                        .Add(New LinkTypeVM(LinkType.SPATIAL2))
                        .Add(New LinkTypeVM(LinkType.SPATIAL))
                        .Add(New LinkTypeVM(LinkType.POLYGON))
                        .Add(New LinkTypeVM(LinkType.POLYGON_REVERSE))
                    End If
                End If
            End With
            Return typeList
        End Get
    End Property

    ''' <summary>
    ''' Dadurch kann bei der Source Column eingestellt werden, dass bei Multitab LinkTypes diese Column nicht editierbar ist.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SourceColumnEditable As Boolean
        Get
            ' Always True in this code, whatever the link type.
            Return True
        End Get
    End Property

    Public ReadOnly Property DestinationTableEditable As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Macro kann zeigen das eine DestinationColumn geschriebeben wird!
    ''' </summary>
    '''<returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DestinationColumnEditable As Boolean
        Get
            'Ausgrauen um LoadRelatedTable nicht zu überschreiben
            If TableRelation.IsNotNull AndAlso RelationType.Equals(New LinkTypeVM(LinkType.SELF_REFERENCING)) Then
                Return False
            End If
            Return True
        End Get
    End Property


    Private _isValid As Boolean?
    ''' <summary>
    ''' The three states mean valid, invalid, and not yet computed (Nothing). Any setter that clears
    ''' it makes the next read run Validate, which also rewrites ErrorMessage.
    ''' </summary>
    Public Property IsValid As Boolean?
        Get
            If _isValid.IsNull Then
                _isValid = Validate()
            End If
            Return _isValid
        End Get
        Private Set(value As Boolean?)
            _isValid = value
            RaisePropertyChanged("IsValid")
            ' ShowDetails derives from IsValid, so it is announced together with it.
            RaisePropertyChanged("ShowDetails")
        End Set
    End Property

    Private _errorMessage As String
    Public Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
        Private Set(value As String)
            _errorMessage = value
            RaisePropertyChanged("ErrorMessage")
        End Set
    End Property

    Private _isEdit As Boolean = False
    Public Property IsEdit As Boolean
        Get
            Return _isEdit
        End Get
        Private Set(ByVal value As Boolean)
            _isEdit = value
            RaisePropertyChanged("IsEdit")
        End Set
    End Property

    Private _isReadonly As Boolean = False
    Public Property IsReadonly As Boolean
        Get
            Return _isReadonly
        End Get
        Set(ByVal value As Boolean)
            _isReadonly = value
            RaisePropertyChanged("IsReadonly")
        End Set
    End Property

    Private _hasMacro As Boolean
    Public Property HasMacro As Boolean
        Get
            Return _hasMacro
        End Get
        Set(value As Boolean)
            _hasMacro = value
            RaisePropertyChanged("HasMacro")
        End Set
    End Property


    Private _hasMacroMessage As String
    Public ReadOnly Property HasMacroMessage As String
        Get
            ' Builds the German summary of macro counts once and caches it until TableRelation is
            ' set again. When the count is zero, it returns an empty string without caching, so
            ' the counts are checked again on the next read.
            If Not _hasMacro Then
                Return ""
            End If
            If _hasMacroMessage.IsNullOrEmpty Then
                Dim e As Integer = GetMultiEditorCount()
                Dim mq As Integer = GetMultiSqlCount()
                Dim s As Integer = GetMacroCount(MacroTypeEnum.Search)
                If e + mq + s = 0 Then
                    Return ""
                End If
                Dim moreThanOne As Boolean = e + mq + s > 1
                Dim builder As New Text.StringBuilder()
                ' Example: 1 MultiEditor, 0 MultiSQL and 2 search macros give "Dieser Verknüpfung
                ' sind 1 MultiEditor- und 2 Such-Makros zugeordnet". Plural wording applies
                ' whenever the total is above one.
                builder.AppendFormat("Dieser Verknüpfung {0} ", If(moreThanOne, "sind", "ist"))
                If e > 0 Then
                    builder.AppendFormat("{0} MultiEditor", e)
                End If
                If e > 0 AndAlso mq > 0 Then
                    builder.Append("- und ")
                End If
                If mq > 0 Then
                    builder.AppendFormat("{0} MultiSQL", mq)
                End If
                If (e > 0 Or mq > 0) AndAlso s > 0 Then
                    builder.Append("- und ")
                End If
                If s > 0 Then
                    builder.AppendFormat("{0} Such", s)
                End If
                builder.AppendFormat("-Makro{0} zugeordnet", If(moreThanOne, "s", ""))

                _hasMacroMessage = builder.ToString
            End If
            Return _hasMacroMessage
        End Get
    End Property

    Public ReadOnly Property ShowDetails As Boolean
        Get
            ' A value not yet computed cannot be Nothing here, because IsValid computes on read,
            ' so details are shown exactly when validation fails.
            Return Not IsValid.GetValueOrDefault
        End Get
    End Property

    ''' <summary>
    ''' Auf False stellen, wenn aus der Tabellenverknüpfungs-Couchmark die Tabelle geladen wird.
    ''' </summary>
    Public Property LoadOtherChildren As Boolean

#End Region

#Region "Private Methods"
    Private Function GetMultiEditorCount() As Integer
        With _tableRelation.Macro
            Return .Where(Function(mac) mac.Type = MacroTypeEnum.MultiTableEdit).Count
        End With
    End Function

    Private Function GetMultiSqlCount() As Integer
        With _tableRelation.Macro
            Return .Where(Function(mac) mac.Type = MacroTypeEnum.MultiTableSQL).Count
        End With
    End Function

    ''' <summary>
    ''' Counts every macro on the relation, whatever its type. CommitEdit uses this count to decide
    ''' on the "several macros affected" notice.
    ''' </summary>
    Private Function GetMacroCount() As Integer
        With _tableRelation.Macro
            Return .Count
        End With
    End Function

    Private Function GetMacroCount(ByVal type As MacroTypeEnum) As Integer
        With _tableRelation.Macro
            Return .Where(Function(m) m.Type.Value = type).Count
        End With
    End Function
#End Region

#Region "Validation"
    Private Function Validate() As Boolean
        Dim errorStr As String = ""

        ' AndAlso stops at the first missing table or type, so at most one of these three messages
        ' is added. With no type, the per-type checks below are skipped entirely.
        Dim valid As Boolean = CheckSourceTable(errorStr) AndAlso CheckDestinationTable(errorStr) AndAlso _
                                  CheckRelationType(errorStr)
        If IsNothing(RelationType) Then
            valid = False
        Else
            Select Case RelationType.Link
                Case LinkType.SINGLE_VALUE
                    ' And binds before AndAlso, so the first check after "valid And" runs and adds
                    ' its message even when valid is already False. The remaining checks run only
                    ' while everything before them is True.
                    valid = valid And CheckSourceColumnEmpty(errorStr) AndAlso CheckSourceColumnExists(errorStr) AndAlso _
                                CheckDestinationColumnEmpty(errorStr) AndAlso CheckDestinationColumnExists(errorStr) AndAlso _
                                CheckColumnDatatypes(errorStr)

                Case LinkType.SELF_REFERENCING
                    valid = valid And CheckSourceColumnExists(errorStr)

                ' Graphical types need both tables mappable, and each column must be "<Object>" or
                ' a spatial column.
                Case LinkType.POLYGON_REVERSE, LinkType.POLYGON, LinkType.SPATIAL, LinkType.SPATIAL2
                    valid = valid And CheckSourceTableMappable(errorStr) AndAlso CheckDestinationTableMappable(errorStr) AndAlso _
                                CheckSourceColumnGraphical(errorStr) AndAlso CheckDestinationColumnGraphical(errorStr)
            End Select
        End If
        ' The duplicate check comes last because it queries the data store and reads TableId from
        ' both tables, which are only known to be non-null once the earlier checks have passed.
        valid = valid AndAlso CheckTableRelationExists(errorStr)

        ' Messages are concatenated in check order, each padded with spaces.
        ErrorMessage = errorStr
        Return valid
    End Function

    Private Function CheckSourceTable(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = SourceTable.IsNotNull
        If Not valid Then
            errorStr += " Basistabelle darf nicht leer sein! "
        End If
        Return valid
    End Function

    Private Function CheckDestinationTable(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = DestinationTable.IsNotNull
        If Not valid Then
            errorStr += " Verknüpfungstabelle darf nicht leer sein! "
        End If
        Return valid
    End Function

    Private Function CheckSourceColumnEmpty(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = SourceColumn.IsNotNull AndAlso Not SourceColumn.Equals(_chooseColumn) _
                                AndAlso SourceColumn.Name.IsNotEmpty
        If Not valid Then
            errorStr += " Spalte Basistabelle darf nicht leer sein! "
        End If
        Return valid
    End Function

    Private Function CheckDestinationColumnEmpty(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = DestinationColumn.IsNotNull AndAlso Not DestinationColumn.Equals(_chooseColumn) _
                                AndAlso DestinationColumn.Name.IsNotEmpty
        If Not valid Then
            errorStr += " Spalte Verknüpfungstabelle darf nicht leer sein! "
        End If
        Return valid
    End Function

    Private Function CheckRelationType(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = RelationType.IsNotNull AndAlso RelationType.IsNotEmpty
        If Not valid Then
            errorStr += " Verbindung darf nicht leer sein! "
        End If
        Return valid
    End Function

    Private Function CheckSourceColumnExists(ByRef errorStr As String) As Boolean
        ' The column is looked up by name in the current list. The list always contains at least
        ' the placeholder once a table is set.
        Dim valid As Boolean = SourceColumnList.IsNotEmpty AndAlso SourceColumn.IsNotNull AndAlso
                                    SourceColumnList.FirstOrDefault(Function(c) c.Name = SourceColumn.Name).IsNotNull
        If Not valid Then
            errorStr += " Spalte Basistabelle ist nicht vorhanden! "
        End If
        Return valid
    End Function

    Private Function CheckDestinationColumnExists(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = SourceColumnList.IsNotEmpty AndAlso DestinationColumnList.IsNotEmpty AndAlso
                                    DestinationColumnList.FirstOrDefault(Function(c) c.Name = DestinationColumn.Name).IsNotNull
        If Not valid Then
            errorStr += " Spalte Verknüpfungstabelle ist nicht vorhanden! "
        End If
        Return valid
    End Function

    Private Function CheckSourceTableMappable(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = SourceTable.IsNotNull AndAlso SourceTable.IsMappable
        If Not valid Then
            errorStr += " Basistabelle muss kartierbar sein! "
        End If
        Return valid
    End Function

    Private Function CheckDestinationTableMappable(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = DestinationTable.IsNotNull AndAlso DestinationTable.IsMappable
        If Not valid Then
            errorStr += " Verknüpfungstabelle muss kartierbar sein! "
        End If
        Return valid
    End Function

    Private Function CheckSourceColumnGraphical(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = SourceColumn.IsNotNull AndAlso (SourceColumn.Name.Equals(_objectColumn.Name) Or SourceColumn.IsUsedSpatial)
        If Not valid Then
            errorStr += " Spalte Basistabelle muss '<Object>' sein! "
        End If
        Return valid
    End Function

    Private Function CheckDestinationColumnGraphical(ByRef errorStr As String) As Boolean
        Dim valid As Boolean = DestinationColumn.IsNotNull AndAlso (DestinationColumn.Name.Equals(_objectColumn.Name) Or DestinationColumn.IsUsedSpatial)
        If Not valid Then
            errorStr += " Spalte Verknüpfungstabelle muss '<Object>' sein! "
        End If
        Return valid
    End Function

    Private Function CheckColumnDatatypes(ByRef errorStr As String) As Boolean
        ' Finds both columns by name in their lists and compares the text form of their Type. For
        ' example, an Int32 key against a String column fails.
        Dim valid As Boolean = SourceColumnList.IsNotEmpty AndAlso DestinationColumnList.IsNotEmpty AndAlso
                        SourceColumnList.Where(Function(c) c.Name = SourceColumn.Name).FirstOrDefault.Type.ToString = DestinationColumnList.Where(Function(c) c.Name = DestinationColumn.Name).FirstOrDefault.Type.ToString
        If Not valid Then
            errorStr += " Die Datentypen der Quell- und Zielspalte müssen übereinstimmen! "
        End If
        Return valid
    End Function

    Private Function CheckTableRelationExists(ByRef errorStr As String) As Boolean
        Dim tabRelationBL As New TableRelationBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
        ' The relation's own id is passed together with both table ids. A True result from
        ' ExistsTableRelation makes the relation invalid.
        Dim valid As Boolean = Not tabRelationBL.ExistsTableRelation(TableRelationId, SourceTable.TableId, DestinationTable.TableId)
        If Not valid Then
            errorStr += " Die Verknüpfung existiert schon! "
        End If
        Return valid
    End Function
#End Region

End Class

End Namespace
