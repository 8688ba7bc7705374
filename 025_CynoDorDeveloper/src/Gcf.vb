' Loads and edits a GCF configuration held in a DataSet read from a .gcx XML file, and exposes its
' dialogs, controls, styles, list values, links and meta relations as info objects built over its
' rows. The DataSet is created lazily on first access: an existing .gcx is read against an XSD
' schema embedded in an assembly, while a missing file makes the class build an empty temporary
' .gcx with default styles. Each lookup maps a Subjects value to a table of the same name and
' filters that table's shared DefaultView, so a view returned by one call is refiltered by the
' next call on the same table. New rows get an ID one above the table's current maximum.
' CheckConfig runs the optional history check and then writes the application's lock file next to
' the configuration.
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports System.Reflection
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Project.ManagementData.Config.Tables
Imports CynoDor.Project.Management.[Shared]
Imports CynoDor.Resources.Resources
Imports CynoDor.[Shared].[Error]

Public Class Gcf
    Implements IGcfInfo
    ''' <summary>
    ''' Only the member names are used in this class: System.Enum.GetName turns a subject into the
    ''' DataSet table name it addresses, for example Subjects.Control into table "Control".
    ''' </summary>
    Public Enum Subjects As Byte
        'Dialogbox
        Dialog = 2
        Control = 3
        'Link
        Link = 4
        'Listenwerte
        ListValue = 7
        'Style
        Style = 8

        Application = 1
        DeveloperMakro = 10
        MetaRelationen = 11   'Beziehung zwischen verknüpften Tabellen im GCF
    End Enum

    ''' <summary>
    ''' Values stored in the Control table's Typ column; the filters below compare Typ against these
    ''' strings.
    ''' </summary>
    Public Const CTL_LABEL As String = "Label"
    Public Const CTL_EDITBOX As String = "EditBox"
    Public Const CTL_MULTI_TEXTBOX As String = "MultiTextBox"
    Public Const CTL_CHECKBOX As String = "CheckBox"
    Public Const CTL_RADIOBUTTON As String = "RadioButton"
    Public Const CTL_BROWSEBOX As String = "BrowseBox"
    Public Const CTL_BROWSEFILEBOX As String = "BrowseFileBox"
    Public Const CTL_DROPLIST As String = "DropList"
    Public Const CTL_DROPTABLE As String = "DropTable"
    Public Const CTL_STYLEBOX As String = "StyleBox"
    Public Const CTL_TREEBOX As String = "TreeBox"
    Public Const CTL_PICTUREBOX As String = "PictureBox"
    Public Const CTL_DOCUMENTBOX As String = "DocumentBox"
    Public Const CTL_DIALOGBOX As String = "DialogBox"
    Public Const CTL_LINKBOX As String = "LinkBox"
    Public Const CTL_LINKLABEL As String = "LinkLabel"
    Public Const CTL_DIALOGBUTTON As String = "DialogButton"
    Public Const CTL_SPECIALBUTTON As String = "SpecialButton"
    Public Const CTL_COMMANDBUTTON As String = "CommandButton"
    Public Const CTL_GROUPBOX As String = "GroupBox"
    Public Const CTL_TABBOX As String = "TabBox"
    Public Const CTL_TABBOXPAGE As String = "TabBoxPage"
    Public Const CTL_INNERDIALOG As String = "InnerDialog"

    Public Const CTL_MULTIEDITORBOX As String = "MultiEditorBox"

    Public Const CTL_OBJECT_BUTTON As String = "ObjectButton"

    Private Const EXT_CFG As String = ".cfg"
    Public Const EXT_GCX As String = ".gcx"
    ''' <summary>
    ''' HasHistory caches its result in _hasHistory, and _historyChecked records that the
    ''' Application row has already been read.
    ''' </summary>
    Private _hasHistory As Boolean
    Private _historyChecked As Boolean
    Private _dataSet As DataSet
    ''' <summary>
    ''' Lazy loader for the configuration. It builds a new temporary file through InitNewGcf when
    ''' the path has no existing file, and otherwise parses a .gcx with the embedded schema. Every
    ''' table lookup in the class goes through this property.
    ''' </summary>
    Private ReadOnly Property DataSet As DataSet
        Get
            If _dataSet Is Nothing Then
                'Gcf-Datei öffnen
                If PathExtension.IsNullOrEmpty Then
                    'Neue Geffunden, also neuen Kopf zusammenstellen
                    InitNewGcf()
                End If
                ' Only .gcx files are read here, not the one InitNewGcf just wrote (its default styles
                ' stay). For a path with another extension _dataSet stays Nothing.
                If _dataSet Is Nothing AndAlso PathExtension = EXT_GCX Then   'Version 3
                    _dataSet = New DataSet
                    Dim asm As Assembly = Assembly.GetAssembly(CynoDor.Project.Management.[Shared].Globals.AppInfo.GetType)
                    ' The schema is read before the data so that ReadXml creates columns with the
                    ' schema's types instead of inferring them all as strings.
                    Using schemaStream = asm.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd")
                        _dataSet.ReadXmlSchema(schemaStream)
                    End Using
                    _dataSet.ReadXml(Path)
                    ' With CaseSensitive off, string comparisons in the RowFilter expressions used
                    ' by the lookups below ignore case.
                    _dataSet.CaseSensitive = False
                    DataTools.SetNumericDefaultValues(_dataSet)
                End If
            End If
            Return _dataSet
        End Get
    End Property

    Private _linkBL As GcfLink
    ''' <summary>
    ''' Wraps the Link table once and keeps the wrapper for later calls.
    ''' </summary>
    Public ReadOnly Property LinkBL As GcfLink
        Get
            If _linkBL Is Nothing Then _linkBL = New GcfLink(DataSet.Tables("Link"))
            Return _linkBL
        End Get
    End Property

    Private _path As String
    ''' <summary>
    ''' The setter accepts only existing files with a .cfg or .gcx extension and throws otherwise.
    ''' The constructor assigns _path directly and skips these checks.
    ''' </summary>
    Public Property Path As String
        Get
            Return _path
        End Get
        Set(value As String)
            If File.Exists(value) Then
                Dim fileIn As New FileInfo(value)
                If fileIn.Extension.IsEqual(EXT_CFG, True) Then
                    _path = value
                ElseIf fileIn.Extension.IsEqual(EXT_GCX, True) Then
                    _path = value
                Else
                    Throw New InvalidOperationException(String.Format(DLG_0221, Environment.NewLine, value))
                End If
            Else
                Throw New FileNotFoundException(String.Format(DLG_0220, Environment.NewLine, value))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Lower-cased extension of Path, or Nothing when no file exists there; the DataSet getter
    ''' treats Nothing as "create a new configuration".
    ''' </summary>
    Private ReadOnly Property PathExtension() As String
        Get
            If File.Exists(Path) Then
                Dim fileIn As New FileInfo(Path)
                Return fileIn.Extension.ToLower
            End If
            Return Nothing
        End Get
    End Property




    ''' <summary>
    ''' Returns an empty string instead of throwing when no file exists at Path; it is used in error
    ''' messages.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            If File.Exists(Path) Then
                Dim fileIn As New FileInfo(Path)
                Return fileIn.Name
            Else
                Return ""
            End If
        End Get
    End Property


    ''' <summary>
    ''' Evaluated once per instance. History is active only when the Application row names a history
    ''' table and HistorieManuell is False; otherwise the value stays False.
    ''' </summary>
    Public ReadOnly Property HasHistory() As Boolean
        Get
            If Not _historyChecked Then
                Dim historyTable As String = GetApplicationInfo.HistorieTabelle
                If historyTable IsNot Nothing AndAlso historyTable <> "" Then
                    _hasHistory = Not GetApplicationInfo.HistorieManuell
                End If
                _historyChecked = True
            End If
            Return _hasHistory
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the global application name when the Application row has no name. ResetLock
    ''' uses this value to build the lock file name.
    ''' </summary>
    Public ReadOnly Property AppName As String
        Get
            Dim tmpName As String = GetApplicationInfo.Name
            If tmpName.IsEmpty Then tmpName = Globals.Info.AppName
            Return tmpName
        End Get
    End Property
    Public ReadOnly Property UseApplicationLock As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Set only by InitNewGcf; CleanUp deletes the file only while this is True.
    ''' </summary>
    Private Property Temporary As Boolean

    ''' <summary>
    ''' Stores the path without the setter's existence and extension checks, so a path to a missing
    ''' file is allowed and makes the DataSet getter create a temporary configuration.
    ''' </summary>
    Public Sub New(path As String)
        Me._path = path
    End Sub


    ''' <summary>
    ''' Runs the history check only when HasHistory is True, then rewrites the lock file. It always
    ''' returns 1; failures surface as exceptions from the history service or the file system.
    ''' </summary>
    Public Function CheckConfig(dataGis As IGisData) As Integer
        Globals.Info.Debug.Write("Start", "CFG.CheckConfig")
        If HasHistory Then
            Dim historyService As New HistoryBaseBL(dataGis, Me)
            historyService.CheckHistory()
        End If

        ' Sperrdatei anlegen
        ResetLock()

        Globals.Info.Debug.Write("END", "CFG.CheckConfig")
        Return 1
    End Function

    ''' <summary>
    ''' Fills the dialog's key column from the MetaRelationen entry for its table with the
    ''' IsKeyColumn key, and leaves it unchanged when there is no such entry.
    ''' </summary>
    Private Sub InitDialogInfo(ByRef dlgInfo As GcfDialogInfo)
        Dim metaInfo As GcfMetaRelationenInfo = GetMetaRelationenInfo(dlgInfo.Tabelle, GcfMetaRelationenInfo.Keys.IsKeyColumn.ToString)
        If metaInfo IsNot Nothing Then
            dlgInfo.Schluesselspalte = metaInfo.Value.ToString
        End If
    End Sub

    ''' <summary>
    ''' Unlike the overloads that take a table name, this one throws when no dialog has the ID
    ''' instead of returning Nothing.
    ''' </summary>
    Public Function GetDialogInfo(id As Long) As GcfDialogInfo
        Dim row As DataRow = GetRowByFilter(Subjects.Dialog, String.Format("{0} = {1}", "ID", id))
        If row IsNot Nothing Then
            Dim dlgInfo As New GcfDialogInfo(row)
            InitDialogInfo(dlgInfo)
            Return dlgInfo
        End If
        Throw New Exception(String.Format(ERR_0050, id, FileName))
    End Function

    Public Function GetDialogInfo(tableName As String) As GcfDialogInfo
        Return GetDialogInfo(tableName, "")
    End Function

    ''' <summary>
    ''' ISNULL(Condition, c) = c matches rows whose Condition equals c and also rows whose Condition
    ''' is null. For example, with condition "" both empty and null conditions match, and with "Art
    ''' = 1" a null-condition row still matches. Of several matches, the first row in DefaultView
    ''' order wins.
    ''' </summary>
    Public Function GetDialogInfo(tableName As String, condition As String) As GcfDialogInfo
        Dim dlgInfo As GcfDialogInfo = Nothing
        Dim filter As String = String.Format("{0} = {1} AND ISNULL({2},{3}) = {4}", "Tabelle", Hq(tableName), "Condition", Hq(condition), Hq(condition))
        Dim row As DataRow = GetRowByFilter(Subjects.Dialog, filter)
        If row IsNot Nothing Then
            dlgInfo = New GcfDialogInfo(row)
            InitDialogInfo(dlgInfo)
        End If
        Return dlgInfo
    End Function

    ''' <summary>
    ''' Sucht nach einer Grafiktabelle und liefert dann das entsprechende Dialoginfo (es ist hier kein gültiger Index auf der
    ''' Spalte grafik_tabelle)
    ''' </summary>
    ''' <param name="tableName">Name der Grafiktabelle</param>
    ''' <remarks>Wird benötigt wegen der Mailfunktion, denn hier wird nur die Grafiktabelle ermittelt</remarks>
    Public Function GetDialogInfoByGrafikTable(tableName As String) As GcfDialogInfo
        Dim dlgInfo As GcfDialogInfo = Nothing
        Dim filter As String = String.Format("{0} = {1} AND ISNULL({2},{3}) = {4}", "Grafiktabelle", Hq(tableName), "Condition", Hq(""), Hq(""))
        Dim row As DataRow = GetRowByFilter(Subjects.Dialog, filter)
        If row IsNot Nothing Then
            dlgInfo = New GcfDialogInfo(row)
            InitDialogInfo(dlgInfo)
        End If
        Return dlgInfo
    End Function

    ''' <summary>
    ''' Picks the dialog whose Condition holds for every record of the selection, or of the named
    ''' subselection table when that table is open.
    ''' </summary>
    Public Function GetDialogInfoWithCondition(tableName As String, subSelectionName As String) As GcfDialogInfo
        Dim sourceView As DataView = GetDefaultViewByTableName(Subjects.Dialog, tableName)
        If sourceView.IsNull Then Return Nothing
        ' A single row without a condition needs no test against the selection and is returned by
        ' its ID directly.
        If sourceView.Count = 1 AndAlso sourceView(0).GetTrimmedRecValueS("Condition").IsEmpty(True) Then
            Return GetDialogInfo(sourceView(0).GetTrimmedRecValueS("ID").ConvertTo(Of Integer)(-1))
        End If

        'Key sites should use Condition when the selection is used to display the correct dialog
        Dim gisData As IGisData = Globals.Info.DataGis
        ' The subselection table is used only when a name is given and that table is open;
        ' otherwise the current GIS selection supplies the records.
        Dim dt As DataTable = If(subSelectionName IsNot Nothing AndAlso gisData.Table(subSelectionName).Open, gisData.Table(subSelectionName).GetDataTable, gisData.Selection.Data)
        Dim idList As New List(Of Long)
        ' With an empty selection featureCount is 0, so every condition passes the count test
        ' below and the first dialog in view order is returned.
        Dim featureCount As Integer = dt.Rows.Count
        Dim conditionList As New List(Of String)
        ' Each condition is applied as a RowFilter to the record table. A dialog counts as
        ' matching only if no record is filtered out; for example, with 5 selected records a
        ' condition that keeps only 4 is rejected.
        For Each conditionRecord As DataRowView In sourceView
            Dim condition As String = conditionRecord.GetTrimmedRecValueS("Condition")
            dt.DefaultView.RowFilter = condition
            conditionList.Add(condition)
            If dt.DefaultView.Count = featureCount Then
                Dim conditionId As Long = conditionRecord.Get("ID", CLng(-1))
                If conditionId <> -1 Then
                    idList.Add(conditionId)
                End If
            End If
        Next
        ' With several matching dialogs the first in view order wins, so the order of the Dialog
        ' table decides between overlapping conditions.
        If idList.Count = 1 Then
            Return GetDialogInfo(idList.First)
        ElseIf idList.Count = 0 Then
            Return Nothing
        ElseIf idList.Count > 1 Then
            Return GetDialogInfo(idList.First)
        End If
        Return Nothing
    End Function

    Public Function GetControlInfo(id As Long) As GcfControlInfo
        ' Controls with DialogID -1 belong to no dialog and are excluded from this lookup.
        Dim row As DataRow = GetRowByFilter(Subjects.Control, String.Format("{0} = {1} AND {2} <> -1", "ID", id, "DialogID"))
        If row IsNot Nothing Then
            Return New GcfControlInfo(row)
        End If
        Return Nothing
    End Function

    Public Function GetDialogInfos() As List(Of GcfDialogInfo)
        Return GetDialogInfos(String.Format("{0} > 0", "ID"))
    End Function

    Public Function GetDialogInfos(onlyMainTbl As Boolean) As List(Of GcfDialogInfo)
        ' The Boolean is formatted as True or False, which the DataView expression reads as a
        ' Boolean literal, for example "ID > 0 AND HauptDialog=True".
        Return GetDialogInfos(String.Format("{0} > 0 AND {1}={2}", "ID", "HauptDialog", onlyMainTbl))
    End Function

    ''' <summary>
    ''' Liefert alle controlInfos aus einem Dialog, deren Funktion einen bestiummten Wert (nicht null!) und einen bestimmten Typ aufweist
    ''' </summary>
    ''' <param name="type">Typ der Funktionswertes</param>
    ''' <param name="value">Wert des Funktionswertes</param>
    Public Function GetControlInfosByFunktionValue(ctlInfo As GcfControlInfo, type As IGcfControlInfo.ItemNameEnum, value As String) As List(Of GcfControlInfo)
        Dim result As New List(Of GcfControlInfo)
        Dim ctlInfos = GetControlInfos(String.Format("{0}={1} AND {2} <> {3} AND {4} LIKE '*{5}={6}*'",
                                                     "DialogID", ctlInfo.DialogId,
                                                     "ID", ctlInfo.Id,
                                                     "Funktion", type, value))
        If ctlInfos IsNot Nothing Then
            For Each controlInfo As GcfControlInfo In ctlInfos
                If controlInfo.GetFunktionItemValue(type).IsEqual(value, True) Then
                    result.Add(controlInfo)
                End If
            Next
        End If


        Return result
    End Function


    ''' <summary>
    ''' A parentControlId of 0 also matches controls with a null ParentControlID, so both count as
    ''' the dialog's top level. Only the six container or selection types listed in typeOR are
    ''' returned.
    ''' </summary>
    Public Function GetSelectionAndContainerControlInfos(dialogId As Long, parentControlId As Long) As List(Of IGcfControlInfo)
        Dim filter As String = String.Format("{0}={1} And ({2}={3} {4})", "DialogID", dialogId, "ParentControlID", parentControlId, If(parentControlId = 0, String.Format(" Or {0} Is Null", "ParentControlID"), ""))
        Dim typeOR As String = String.Format(" AND ({0} = '{1}' OR {2} = '{3}' OR {4} = '{5}' OR {6} = '{7}' OR {8} = '{9}' OR {10} = '{11}')",
                                             "Typ", CTL_DOCUMENTBOX, "Typ", CTL_DIALOGBOX, "Typ", CTL_LINKBOX, "Typ", CTL_TABBOX, "Typ", CTL_TABBOXPAGE, "Typ", CTL_GROUPBOX)
        Return GetControlInfos(filter & typeOR)
    End Function

    ''' <summary>
    ''' Liefert Controlinfos aus einem Dialog, deren übergeordnetes Element einen bestimmten Wert aufweist
    ''' </summary>
    ''' <param name="dialogId">Id des Dialogs im kontext on dem gesucht werden soll</param>
    ''' <param name="parentControlId">Wert des übergeordneten Elements</param>
    Public Function GetControlInfos(dialogId As Long, parentControlId As Long) As List(Of IGcfControlInfo)
        ' Same parent rule as above: parent 0 includes rows whose ParentControlID is null.
        Return GetControlInfos(String.Format("{0}={1} AND ({2}={3} {4})", "DialogID", dialogId, "ParentControlID", parentControlId, If(parentControlId = 0, String.Format(" Or {0} Is Null", "ParentControlID"), "")))
    End Function
    ''' <summary>
    ''' Interface version of GetControlInfos that returns an array instead of a list.
    ''' </summary>
    Public Function GetControlInfosIF(filter As String) As IGcfControlInfo() Implements IGcfInfo.GetControlInfos
        Return GetControlInfos(filter).ToArray
    End Function

    Public Function GetControlInfos(filter As String) As List(Of IGcfControlInfo)
        Return GetControlInfos(filter, False)
    End Function

    Public Function GetGcfPath() As String Implements IGcfInfo.GetGcfPath
        Return Path
    End Function

    ''' <summary>
    ''' Unless showNegativeIDs is set, controls with ID 0 or below are hidden by appending ID &gt;
    ''' 0, on its own for an empty filter or joined with AND otherwise. Results are ordered by
    ''' Sortierung, then ID, and Nothing is returned instead of an empty list when nothing matches.
    ''' </summary>
    Public Function GetControlInfos(filter As String, showNegativeIDs As Boolean) As List(Of IGcfControlInfo)
        If Not showNegativeIDs Then
            If filter.Trim = "" Then
                filter &= String.Format("{0} > 0", "ID")
            Else
                filter &= String.Format(" AND {0} > 0", "ID")
            End If
        End If
        Dim view As DataView = GetViewByFilter(Subjects.Control, filter)
        view.Sort = String.Format("{0}, {1}", "Sortierung", "ID")
        Dim resultList As New List(Of IGcfControlInfo)
        If view Is Nothing OrElse view.Count = 0 Then Return Nothing
        For Each rowVw As DataRowView In view
            resultList.Add(New GcfControlInfo(rowVw.Row))
        Next
        Return resultList
    End Function


    Public Function GetControlInfosByTyp(dialogId As Long, ctlTyp As String) As List(Of IGcfControlInfo)
        ' Only controls whose ParentControlID is below 1 are considered, that is, those not placed
        ' inside a container.
        Return GetControlInfos(String.Format("{0} = {1} AND {2} < 1 AND {3} = '{4}'", "DialogID", dialogId, "ParentControlID", "Typ", ctlTyp))
    End Function

    Public Function GetControlInfosByTyp(ctlTyp As String) As List(Of IGcfControlInfo)
        Return GetControlInfos(String.Format("{0} = '{1}'", "Typ", ctlTyp))
    End Function

    ''' <summary>
    ''' Liefert alle Controls eines bestimmten Typs für einen Dialog. Auch enthalten sind Controls auf die in einem Container zugegriffen wird
    ''' </summary>
    ''' <param name="dialogId">Dialog der überprüft werden soll</param>
    ''' <param name="ctlTyp">Typ des Controls</param>
    Public Function GetAllControlInfosByTyp(dialogId As Long, ctlTyp As String) As IEnumerable(Of IGcfControlInfo)
        ' Unlike the two-argument GetControlInfosByTyp, this has no parent condition, so controls
        ' inside containers are included too.
        Return GetControlInfos(String.Format("{0} = {1} AND {2} = '{3}'", "DialogID", dialogId, "Typ", ctlTyp))
    End Function

    ''' <summary>
    ''' Returns the first row whose name matches, or Nothing when no style has that name.
    ''' </summary>
    Public Function GetStyleInfo(styleName As String) As GcfStyleInfo
        Dim view As DataView = GetViewByFilter(Subjects.Style, String.Format("{0}={1}", "Name", Hq(styleName)))
        view.Sort = "Name"
        If view Is Nothing Then Return Nothing
        If view.Count = 0 Then Return Nothing
        Return New GcfStyleInfo(view(0).Row)
    End Function

    ''' <summary>
    ''' Always returns an info object: when the Application table is empty, a row with ID 1 is added
    ''' to the DataSet, and it is written out on the next save.
    ''' </summary>
    Public Function GetApplicationInfo() As GcfApplicationInfo
        Dim table As DataTable = DataSet.Tables("Application")
        Dim row As DataRow
        If table.Rows.Count > 0 Then
            row = table.Rows(0)
        Else
            row = table.NewRow
            row("ID") = 1
            table.Rows.Add(row)
        End If
        Return New GcfApplicationInfo(row)
    End Function

    ''' <summary>
    ''' The new control gets the next free ID and is placed after the controls its dialog already
    ''' has.
    ''' </summary>
    Public Function AddControlInfo(dialogId As Integer) As GcfControlInfo
        Dim id As Long = GetNewId(Subjects.Control)
        ' Nothing compares as 0 for a numeric type, so this returns Nothing only when GetNewId
        ' yields 0, which happens when the highest existing ID is -1.
        If id = Nothing Then Return Nothing

        Dim sortId As Byte = GetSortierId(dialogId)

        Dim row As DataRow = DataSet.Tables("Control").NewRow
        row("ID") = id
        row("Sortierung") = sortId
        row("DialogID") = dialogId

        DataSet.Tables("Control").Rows.Add(row)
        Return New GcfControlInfo(row)
    End Function
    ''' <summary>
    ''' New dialogs start with HasReport and Deletable set to True; the other columns keep their
    ''' defaults.
    ''' </summary>
    Public Function AddDialogInfo() As GcfDialogInfo
        Dim id As Integer = GetNewId(Subjects.Dialog)
        If id = Nothing Then Return Nothing

        Dim row As DataRow = DataSet.Tables("Dialog").NewRow
        row("ID") = id

        row("HasReport") = True
        row("Deletable") = True

        DataSet.Tables("Dialog").Rows.Add(row)
        Return New GcfDialogInfo(row)
    End Function

    Public Function AddMetaRelationenInfo() As GcfMetaRelationenInfo
        Dim id As Integer = GetNewId(Subjects.MetaRelationen)
        If id = Nothing Then Return Nothing

        Dim row As DataRow = DataSet.Tables("MetaRelationen").NewRow
        row("ID") = id

        DataSet.Tables("MetaRelationen").Rows.Add(row)
        Return New GcfMetaRelationenInfo(row)
    End Function

    Public Function AddLinkInfo() As GcfLinkInfo

        Dim id As Integer = GetNewId(Subjects.Link)
        If id = Nothing Then Return Nothing

        Dim row As DataRow = DataSet.Tables("Link").NewRow
        row("ID") = id

        DataSet.Tables("Link").Rows.Add(row)
        Return New GcfLinkInfo(row)
    End Function

    ''' <summary>
    ''' No ID is assigned here; the caller must set ListID and the other columns of the returned
    ''' row.
    ''' </summary>
    Public Function AddListValueInfo() As GcfListValueInfo
        Dim row As DataRow = DataSet.Tables("ListValue").NewRow
        DataSet.Tables("ListValue").Rows.Add(row)
        Return New GcfListValueInfo(row)
    End Function

    ''' <summary>
    ''' Items are sorted by Sort, then Value. A null Value becomes an empty string and a null Text
    ''' falls back to the Value, so Value "3" with no Text shows "3". Nothing is returned when the
    ''' list has no entries.
    ''' </summary>
    Public Function GetListValues(listId As Long) As IEnumerable(Of ListBoxItem)
        Dim filter As String = String.Format("listID={0}", listId.ToString)
        Dim view As DataView = GetViewByFilter(Subjects.ListValue, filter)
        view.Sort = String.Format("{0},{1}", "Sort", "Value")
        Dim itemList As New List(Of ListBoxItem)
        If view.IsNull OrElse view.Count = 0 Then Return Nothing
        For Each rowVw As DataRowView In view
            Dim itm As New ListBoxItem
            If rowVw("Value") Is DBNull.Value Then
                itm.Value = ""
            Else
                itm.Value = rowVw("Value").ToString
            End If
            If rowVw("Text") Is DBNull.Value Then
                itm.Text = itm.Value
            Else
                itm.Text = rowVw("Text").ToString
            End If
            itemList.Add(itm)
        Next
        Return itemList
    End Function

    ''' <summary>
    ''' Ermittelt alle Tabellen, die eine bestimmte Eigenschaft haben (siehe auch Key in GcfMetaRelationenInfo.Keys)
    ''' </summary>
    Public Function GetMetaRelationenTablesByKeyValue(key As GcfMetaRelationenInfo.Keys, value As Boolean) As List(Of String)
        Dim resultList As New List(Of String)
        Dim view As DataView = GetViewByFilter(Subjects.MetaRelationen, String.Format("{0}= {1} And {2} = {3} ", "Key", Tools.HQ(key.ToString), "Value", Tools.HQ(value.ToString)))
        If view.IsNull OrElse view.Count = 0 Then Return resultList
        For Each rowVw As DataRowView In view
            resultList.Add(CStr(rowVw("Table")))
        Next
        Return resultList
    End Function

    ''' <summary>
    ''' Alle MetaRelationen-Einträge mit diesem Key und Value (die Synchronisation fragt so ihre SyncType-Tabellen ab); Nothing, wenn keiner passt.
    ''' </summary>
    Public Function GetMetaRelationenInfosByKeysValues(key As String, value As String) As GcfMetaRelationenInfo()
        Dim view As DataView = GetViewByFilter(Subjects.MetaRelationen, String.Format("{0}= {1} And {2} = {3} ", "Key", Tools.HQ(key), "Value", Tools.HQ(value)))
        If view.IsNull OrElse view.Count = 0 Then Return Nothing
        Return view.Cast(Of DataRowView).Select(Function(rowVw) New GcfMetaRelationenInfo(rowVw.Row)).ToArray
    End Function

    ''' <summary>
    ''' Returns the first entry for the given table and key, or Nothing when there is none.
    ''' </summary>
    Public Function GetMetaRelationenInfo(table As String, key As String) As GcfMetaRelationenInfo
        Dim row As DataRow = GetRowByFilter(Subjects.MetaRelationen, String.Format("{0} = {1} AND {2} = {3}", "Table", Tools.HQ(table), "Key", Tools.HQ(key)))
        If row IsNot Nothing Then
            Return New GcfMetaRelationenInfo(row)
        End If
        Return Nothing
    End Function


    Private _textLabelTables As List(Of String)
    ''' <summary>
    ''' Ermittelt alle Aktionstabellen, die einen Textlabel versorgen. (Wir benötigen diese zum Syncen der Tabellen in der Beziehungsabfrage).
    ''' </summary>
    Public Function GetTextLabelTables(datagis As IGisData) As List(Of String)
        If _textLabelTables Is Nothing Then
            _textLabelTables = New List(Of String)
            Dim gisData As CynoDor.Gis.MapInfo.Data = datagis.ToMiDataGis
            Try
                'Tabellen holen, die Label ansteuern
                Dim gcfTable As DataTable = gisData.CreateTempTable("gmMetaTable", "tmpGcfRelationen", String.Format("{0}={1} AND {2}={3}", "Key", gisData.HandleQuotes("TextLabel"), "Value", gisData.HandleQuotes("True"))).GetDataTable
                If gcfTable.IsNotNull Then
                    'Datengruppeninfo ermitteln (über die HauptTabelle darin )
                    Dim groupID As Guid = Globals.Info.GetGroupId(GetDialogInfos(True).First.Tabelle)

                    'Relationen "mappen"
                    Dim relTable As DataTable = gisData.CreateTempTable("gmGroupTable", "tmpRelationen", String.Format("{0}={1} ", "GroupId", gisData.HandleQuotes(groupID.ToString))).GetDataTable

                    For Each row As DataRow In gcfTable.Rows
                        Dim tableName As String = GetTrimmedRecValueS(row, "TableName")

                        ' A table from the label list is kept only when the group's relations
                        ' contain it. For example, label tables "A" and "B" with only "A" in the
                        ' group give ["A"]. Contains keeps each name once.
                        relTable.DefaultView.RowFilter = String.Format("{0}={1}", "TableName", Tools.HQ(tableName))

                        For Each rowViw As DataRowView In relTable.DefaultView
                            Dim table As String = rowViw.GetTrimmedRecValueS("TableName")
                            If Not _textLabelTables.Contains(table) Then
                                _textLabelTables.Add(table)
                            End If
                        Next
                    Next

                End If

            Finally
                ' Both temporary GIS tables are closed even when a query fails.
                gisData.Table("tmpRelationen").Close()
                gisData.Table("tmpGcfRelationen").Close()
            End Try
        End If
        Return _textLabelTables
    End Function

    ''' <summary>
    ''' Saving is supported only for .gcx configurations; a .cfg path raises an InfoException.
    ''' </summary>
    Public Sub SaveAS(path As String)
        If PathExtension = EXT_GCX Then
            SaveAsGcx(path)
        Else
            Throw New InfoException(ERR_0051)
        End If
    End Sub
    ''' <summary>
    ''' Changes the in-memory DataSet before writing it: the gsysversion table is dropped and ID
    ''' columns are renamed, so the loaded tables keep the new column names after the save.
    ''' </summary>
    Public Sub SaveAsGcx(path As String)
        Try
            ' DataSetName becomes the root element name of the written XML.
            DataSet.DataSetName = "gcx"
            Dim vTable As DataTable = DataSet.Tables("gsysversion")
            If vTable.IsNotNull Then
                DataSet.Tables.Remove(vTable)
            End If
            For Each table As DataTable In DataSet.Tables

                ' When both mapinfo_id and ID exist, ID is kept as Id and mapinfo_id is dropped.
                ' When only mapinfo_id exists, it becomes Id and the primary key. The key is
                ' cleared first because a column in the primary key cannot be removed or swapped
                ' out.
                Dim idCol As DataColumn = table.Columns("mapinfo_id")
                If idCol.IsNotNull Then
                    If table.Columns("ID").IsNotNull Then
                        table.Columns("ID").ColumnName = "Id"
                        table.PrimaryKey = Nothing
                        table.Columns.Remove(idCol)
                    Else
                        table.PrimaryKey = Nothing
                        idCol.ColumnName = "Id"
                        table.PrimaryKey = New DataColumn() {table.Columns("Id")}
                    End If
                End If
                ' Every "ID" inside a column name becomes "Id", for example DialogID to DialogId
                ' and ParentControlID to ParentControlId.
                For Each datacol As DataColumn In table.Columns
                    datacol.ColumnName = datacol.ColumnName.Replace("ID", "Id")
                Next
                ' Puts Id first in tables that have it, so it is the first child element of each
                ' row in the XML.
                table.Columns("Id")?.SetOrdinal(0)
            Next

            ' Marks all rows as unchanged, so the XML is written without pending row states.
            DataSet.AcceptChanges()
            DataSet.WriteXml(path)
        Catch ex As Exception
            Console.WriteLine(FileName)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the file only when InitNewGcf created it; errors during the delete are ignored.
    ''' </summary>
    Public Sub CleanUp()
        If Temporary Then
            If File.Exists(Path) Then
                Try
                    File.Delete(Path)
                Catch
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the .gcx extension counts here, although the Path setter also accepts .cfg.
    ''' </summary>
    Public Shared Function FileIsConfigFile(fileName As String) As Boolean
        Return IO.Path.GetExtension(fileName).IsIn(EXT_GCX)
    End Function

    ''' <summary>
    ''' GetTempFileName creates an empty .tmp file. Its base name is reused for a .gcx in the same
    ''' folder, and the .tmp file is then deleted.
    ''' </summary>
    Private Sub InitNewGcf()
        Temporary = True
        Dim tempFileName As String = System.IO.Path.GetTempFileName

        Dim gcxFileName As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(tempFileName), System.IO.Path.GetFileNameWithoutExtension(tempFileName) & EXT_GCX)
        System.IO.File.Delete(tempFileName)

        ' _dataSet must be set before SaveAsGcx runs, because SaveAsGcx reads the DataSet
        ' property, which would otherwise call InitNewGcf again.
        _dataSet = New DataSet
        Dim asm As Assembly = Assembly.GetAssembly(CynoDor.Project.Management.[Shared].Globals.AppInfo.GetType)
        Using schemaStream = asm.GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd")
            _dataSet.ReadXmlSchema(schemaStream)
        End Using

        ' Writes a schema-only .gcx so that Path points to an existing file; the default styles
        ' are added afterwards and exist only in memory until the next save.
        SaveAsGcx(gcxFileName)

        ' Set through the field because the Path setter requires the file to exist already.
        _path = gcxFileName

        DataTools.SetNumericDefaultValues(DataSet)

        AddDefaultStyleTable()
    End Sub

    ''' <summary>
    ''' Adds five styles: a bold main style, a 10-point heading in red 100, and bold red, green and
    ''' blue styles at 255 in their channel.
    ''' </summary>
    Private Sub AddDefaultStyleTable()

        AddDefaultStyleRow("Hauptmerkmal", -1, True, False, False, -1, -1, -1)
        AddDefaultStyleRow("Ueberschrift", 10, True, False, False, 100, -1, -1)
        AddDefaultStyleRow("Rot", -1, True, False, False, 255, -1, -1)
        AddDefaultStyleRow("Gruen", -1, True, False, False, -1, 255, -1)
        AddDefaultStyleRow("Blau", -1, True, False, False, -1, -1, 255)
    End Sub

    ''' <summary>
    ''' A value of -1 for the size or a color channel leaves that column unset. For example,
    ''' "Ueberschrift" sets FontSize 10 and ColorRed 100 and leaves green and blue unset. Every
    ''' default style is enabled for both Label and Editor.
    ''' </summary>
    Private Sub AddDefaultStyleRow(name As String, fontSize As Single, fontBold As Boolean, fontItalic As Boolean, fontUnderline As Boolean, colorRed As Single, colorGreen As Single, colorBlue As Single)
        Dim table As DataTable = DataSet.Tables("Style")
        Dim row As DataRow = table.NewRow
        row("Name") = name
        If fontSize <> -1 Then
            row("FontSize") = fontSize
        End If
        row("FontBold") = fontBold
        row("FontItalic") = fontItalic
        row("FontUnderline") = fontUnderline
        If colorRed <> -1 Then
            row("ColorRed") = colorRed
        End If
        If colorGreen <> -1 Then
            row("ColorGreen") = colorGreen
        End If
        If colorBlue <> -1 Then
            row("ColorBlue") = colorBlue
        End If
        row("Label") = True
        row("Editor") = True
        table.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Next ID is the column maximum plus 1, or 1 for an empty table. For ListValue the maximum of
    ''' ListID is used instead, so a new list number follows the highest existing one. Example: IDs
    ''' 3, 7 and 12 give 13.
    ''' </summary>
    Private Function GetNewId(subject As Subjects) As Integer
        Dim tableName As String = System.Enum.GetName(subject.GetType, subject)
        If DataSet.Tables(tableName).Rows.Count = 0 Then
            Return 1
        Else
            If subject = Subjects.ListValue Then
                Return CInt(DataSet.Tables(tableName).Compute(String.Format("Max({0})", "ListID"), "")) + 1
            Else
                Return CInt(DataSet.Tables(tableName).Compute(String.Format("Max({0})", "ID"), "")) + 1
            End If
        End If
    End Function


    ''' <summary>
    ''' The Byte cast throws an OverflowException once a dialog already holds 255 controls.
    ''' </summary>
    Private Function GetSortierId(dlgId As Integer) As Byte
        Dim view As DataView = New DataView(DataSet.Tables("Control"))
        ' The emptiness test counts the whole Control table before the dialog filter is applied;
        ' for an existing table the result is the dialog's control count plus 1, for example 4
        ' controls give position 5.
        If view.Count > 0 Then
            view.RowFilter = String.Format("{0}={1}", "DialogID", dlgId)
            Return CType(view.Count + 1, Byte)
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Replaces the RowFilter on the table's shared DefaultView and returns its first row, or
    ''' Nothing when no row matches. A missing table raises an InvalidOperationException.
    ''' </summary>
    Private Function GetRowByFilter(subject As Subjects, filter As String) As DataRow
        Dim tableName As String = System.Enum.GetName(subject.GetType, subject)
        If IsNothing(DataSet.Tables(tableName)) Then
            Throw New InvalidOperationException(String.Format(DLG_0219, tableName))
        End If
        DataSet.Tables(tableName).DefaultView.RowFilter = filter
        If DataSet.Tables(tableName).DefaultView.Count = 0 Then
            Return Nothing
        End If
        Return DataSet.Tables(tableName).DefaultView.Item(0).Row
    End Function

    Private Function GetDefaultViewByTableName(subject As Subjects, tablename As String) As DataView
        Dim tableName_ As String = System.Enum.GetName(subject.GetType, subject)
        If IsNothing(DataSet.Tables(tableName_)) Then
            Throw New InvalidOperationException(String.Format(DLG_0219, tableName_))
        End If
        ' Keeps the rows for the table whose Condition is null or non-empty. NOT Condition = '' is
        ' false for a null Condition, so the ISNULL branch is what admits those rows.
        Dim filter As String = $"Tabelle = {Hq(tablename)} AND (NOT Condition = {Hq("")} OR Isnull(Condition,'Null Column') = 'Null Column')"
        DataSet.Tables(tableName_).DefaultView.RowFilter = filter

        If DataSet.Tables(tableName_).DefaultView.Count = 0 Then
            Return Nothing
        End If
        Return DataSet.Tables(tableName_).DefaultView
    End Function


    ''' <summary>
    ''' Returns the table's DefaultView itself, never Nothing. Its filter is replaced by the next
    ''' lookup on the same table, so callers must read or copy the rows first.
    ''' </summary>
    Private Function GetViewByFilter(subject As Subjects, filter As String) As DataView
        Dim tableName As String = System.Enum.GetName(subject.GetType, subject)
        If IsNothing(DataSet.Tables(tableName)) Then
            Throw New InvalidOperationException(String.Format(DLG_0219, tableName))
        End If
        DataSet.Tables(tableName).DefaultView.RowFilter = filter
        Return DataSet.Tables(tableName).DefaultView
    End Function

    Private Function GetDialogInfos(filter As String) As List(Of GcfDialogInfo)
        Dim view As DataView = GetViewByFilter(Subjects.Dialog, filter)
        If view Is Nothing OrElse view.Count = 0 Then Return Nothing
        Dim resultList As New List(Of GcfDialogInfo)
        ' InitDialogInfo filters only the MetaRelationen view, so the Dialog view being iterated
        ' keeps its filter during the loop.
        For Each rowVw As DataRowView In view
            Dim dialogInfo As New GcfDialogInfo(rowVw.Row)
            resultList.Add(dialogInfo)
            InitDialogInfo(dialogInfo)
        Next
        Return resultList
    End Function

    ''' <summary>
    ''' The lock file is named after AppName and placed in the configuration's folder. OpenOrCreate
    ''' does not truncate, so the line of spaces overwrites the start of any existing content.
    ''' FileShare.None makes the open fail with an IOException while another process holds the file.
    ''' </summary>
    Private Sub ResetLock()
        Dim tW As TextWriter = Nothing
        Dim sW As StreamWriter = Nothing

        Dim lockPath As String = System.IO.Path.Combine(New System.IO.FileInfo(Me.Path).DirectoryName, AppName.Trim & ".lock")

        Try
            Dim fS As New FileStream(lockPath, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None) With {.Position = 0}
            sW = New StreamWriter(fS)
            tW = TextWriter.Synchronized(sW)
            tW.WriteLine("                                       ")
        Finally
            ' Closing the synchronized writer also closes the StreamWriter and the underlying
            ' FileStream.
            If tW IsNot Nothing Then
                tW.Close()
            End If
            If sW IsNot Nothing Then
                sW.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Wraps the value in single quotes and doubles embedded quotes for DataView filter
    ''' expressions, so O'Brien becomes 'O''Brien'. A Nothing value throws a NullReferenceException.
    ''' </summary>
    Private Function Hq(value As String) As String
        Return $"'{value.Replace("'", "''")}'"
    End Function

End Class
