' Holds a GCF configuration stored as an Access database file. The path is kept first, and the
' database and its DataSet open lazily on first use, either from an existing file or from a
' template extracted to a temp location. Lookups of dialogs, controls, styles, list values, macros
' and meta relations go through private helpers that map a Subjects member to the DataTable of the
' same name and set a RowFilter on that table's shared DefaultView. Add methods change only the
' in-memory DataSet; GetMetaRelationenInfos and SaveAS write to a database file. CheckConfig
' collects temporary tables, runs the history check when enabled and resets the application lock
' file.
Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Data.Access
Imports CynoDor.Data.DB
Imports CynoDor.Data.Tables.Gcf
Imports CynoDor.Extensions
Imports System.Resources
Imports CynoDor.Resources
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis.MapInfo
Imports System.IO
Imports System.Windows.Forms

Namespace Developer


    ''' <summary>
    ''' Klasse zum Verwalten von GCF-Dateien
    '''   
    ''' </summary>
    Public Class Gcf
        Implements IGcfInfo

#Region " Member "

        ''' <summary>
        ''' Enumeration um in Abfragen festzustellen, welche Tabelle verwendet wird
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum Subjects As Byte
            ''' <summary>
            ''' The lookup helpers pass these members through Enum.GetName and use the result as the
            ''' DataTable name, so each member name must match a table in the DataSet. Renaming a
            ''' member changes which table is read, while the numeric values play no part in the
            ''' shown lookups.
            ''' </summary>
            Application = 1
            Dialog = 2
            Control = 3
            Link = 4
            System = 5
            TabellenDefinition = 6
            ListValue = 7
            Style = 8
            DevMenu = 9
            DeveloperMakro = 10
            MetaRelationen = 11
            Search = 12
            SearchButtons = 13
            SearchColumns = 14
        End Enum

#End Region ' Member

#Region " Felder "

        ''' <summary>
        ''' Caches the result of HasHistory for the life of the instance, so later edits to the
        ''' application row are not picked up after the first read.
        ''' </summary>
        Private _hasHistory As Boolean
        Private _historyChecked As Boolean

#End Region 'Felder

#Region " Konstanten "

        'Kontroll-Typen
        Public Const CTL_LABEL As String = "Label"
        ''' <summary>
        ''' These strings are compared against the Typ column in control filters; CTL_LABEL is also
        ''' used as a column name when default style rows are written.
        ''' </summary>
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

        'Dateitypen
        Public Const EXT_CFG As String = ".cfg"
        ''' <summary>
        ''' The Path setter compares these case-insensitively, and SaveAS compares them against the
        ''' lowercased PathExtension, so both must stay lowercase.
        ''' </summary>
        Public Const EXT_GCF As String = ".gcf"

#End Region ' Konstanten

#Region " Felder "

        ''' <summary>
        ''' Filled by GetTemporaryGcfTables; each call appends without clearing, so calling
        ''' CheckConfig twice lists the same tables twice.
        ''' </summary>
        Private ReadOnly _tempGcfTables As New List(Of String)
        ''' <summary>
        ''' _dataBase and _dataSet stay Nothing until the DataBase or DataSet property is first
        ''' read; InitNewGcf may fill both in one step.
        ''' </summary>
        Private _dataBase As AccDatabase
        Private _dataSet As DataSet
        ''' <summary>
        ''' Created once over the Link table by the LinkBL property and reused afterwards.
        ''' </summary>
        Private _linkBL As Link
        Private _path As String
        ''' <summary>
        ''' True only after InitNewGcf built a temp file; CleanUp deletes the file only in that
        ''' case.
        ''' </summary>
        Private Property Temporary As Boolean
#End Region ' Felder

#Region " Konstruktor "

        ''' <summary>
        ''' Konstruktor mit Übergabe des Pfades für die Gcf die angegeben wurde.
        ''' </summary>
        ''' <param name="gcfPath"></param>
        ''' <remarks></remarks>
        Public Sub New(gcfPath As String)
            ' The path is stored without the checks in the Path setter. A path to a missing file
            ' makes FileName return "", and the first database access then creates a new temporary
            ' GCF and replaces this path.
            _path = gcfPath
        End Sub

#End Region ' Konstruktor

#Region " Private Eigenschaften "

        ''' <summary>
        ''' Gibt die DataBase zurück
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property DataBase As AccDatabase
            Get
                ' Chooses between loading and creating by FileName, which is empty whenever the
                ' file at Path does not exist, so a missing file silently leads to a new temporary
                ' GCF rather than an error.
                If _dataBase Is Nothing Then
                    'Database initialisieren
                    If Not String.IsNullOrEmpty(FileName) Then
                        'Gcf aus mdb-Datei laden
                        InitFromMdb()
                    Else
                        'Neue Gcf initialisieren
                        InitNewGcf()
                    End If
                End If
                Return _dataBase
            End Get
        End Property

        ''' <summary>
        ''' Gibt die DataSet zurück
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property DataSet As DataSet
            Get
                If _dataSet Is Nothing Then
                    ' Reading DataBase can run InitNewGcf, which already fills _dataSet; the
                    ' second check keeps that set instead of loading a fresh one.
                    Dim db = DataBase
                    If _dataSet Is Nothing Then _dataSet = db.GetDataSet()
                    ' Case-insensitive matching makes filters such as Tabelle = 'Strassen' also
                    ' find 'STRASSEN', and the same holds for style names and meta relation keys.
                    _dataSet.CaseSensitive = False
                    DataTools.SetNumericDefaultValues(_dataSet)
                End If
                Return _dataSet
            End Get
        End Property

#End Region ' Private Eigenschaften

#Region " öffentliche Eigenschaften "
        Public ReadOnly Property LinkBL As Link
            Get
                If _linkBL Is Nothing Then
                    ' Built from the Link table on first access, which also forces the lazy
                    ' database load.
                    _linkBL = New Link(DataSet.Tables("Link"))
                End If
                Return _linkBL
            End Get
        End Property

        ''' <summary>
        ''' Ruft den vollen Pfad für die Gcf-Datei ab oder legt ihn fest
        ''' </summary>
        ''' <value>Gcf-Pfad</value>
        ''' <returns>Gcf-Pfad</returns>
        ''' <remarks></remarks>
        Public Property Path As String
            Get
                Return _path
            End Get
            Set(value As String)
                ' The value must name an existing file ending in .cfg or .gcf, in any letter case;
                ' otherwise FileNotFoundException or InvalidOperationException is thrown with the
                ' resource text. An already loaded DataSet is not reloaded, so a new path only
                ' affects FileName, SaveAS and the lock file location.
                If File.Exists(value) Then
                    Dim fileInfo As New FileInfo(value)
                    If fileInfo.Extension.IsEqual(Gcf.EXT_CFG, True) Then
                        _path = value
                    ElseIf fileInfo.Extension.IsEqual(Gcf.EXT_GCF, True) Then
                        _path = value
                    Else
                        Throw New InvalidOperationException(String.Format(Resources.Resources.DLG_0221, Environment.NewLine, value))
                    End If
                Else
                    Throw New FileNotFoundException(String.Format(Resources.Resources.DLG_0220, Environment.NewLine, value))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ruft die Dateinendung für die Gcf-Datei ab
        ''' </summary>
        ''' <value>Gcf-Dateiendung</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property PathExtension As String
            Get
                ' Returns the lowercased extension, or Nothing when the file is missing; SaveAS
                ' treats Nothing like .cfg.
                If File.Exists(Path) Then
                    Dim fileInfo As New FileInfo(Path)
                    Return fileInfo.Extension.ToLower()
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gibt den Dateinamen zurück
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FileName As String
            Get
                ' Returns the name with extension, for example "Projekt.gcf", or "" when the file
                ' is missing; DataBase relies on the empty case to decide to create a new GCF.
                If File.Exists(Path) Then
                    Dim fileInfo As New FileInfo(Path)
                    Return fileInfo.Name
                Else
                    Return ""
                End If
            End Get
        End Property
#End Region ' öffentliche Eigenschaften

#Region " öffentliche Methoden "

        Public ReadOnly Property HasHistory As Boolean
            Get
                ' True only when the application row names a non-empty HistorieTabelle and
                ' HistorieManuell is False; a null or empty table name leaves it False. The answer
                ' is computed once, and reading GetApplicationInfo can add an application row if
                ' none exists.
                If Not _historyChecked Then
                    Dim historyName = GetApplicationInfo.HistorieTabelle
                    If historyName IsNot Nothing Then
                        If historyName <> "" Then
                            _hasHistory = Not GetApplicationInfo.HistorieManuell
                        End If
                    End If
                    _historyChecked = True
                End If
                Return _hasHistory
            End Get
        End Property

        Public ReadOnly Property AppName As String
            Get
                ' Falls back to the running application's name when the GCF's application row has
                ' no name.
                Dim name = GetApplicationInfo.Name
                If name.IsEmpty() Then
                    name = ApplicationInfoDev.GetInfo.AppName
                End If
                Return name
            End Get
        End Property

        Public ReadOnly Property UseApplicationLock As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Steps run in this order: temporary tables are collected, the history check runs when
        ''' HasHistory is True, and the lock file is reset. The result is 1 in every path that
        ''' returns; failures surface as exceptions, and the first step can trigger the lazy
        ''' database load.
        ''' </summary>
        Public Function CheckConfig(dataGis As IGisData) As Integer
            ApplicationInfoDev.GetInfo.Debug.Write("Start", "CFG.CheckConfig")
            GetTemporaryGcfTables()
            'Dialoge für Log auslesen
            If HasHistory Then
                Dim historyBL = New HistoryBaseBL(dataGis, Me)
                historyBL.CheckHistory()
            End If

            ResetLock()
            ApplicationInfoDev.GetInfo.Debug.Write("END", "CFG.CheckConfig")
            Return 1
        End Function

#End Region ' öffentliche Methoden

#Region " private Methoden "

        Private Sub GetTemporaryGcfTables()
            ' Passing True matches only rows whose Value is exactly "True" for the Temporary key;
            ' a Nothing result adds nothing.
            Dim relationenInfos = GetMetaRelationenInfosByKeysValues(GcfMetaRelationenInfo.Keys.Temporary.ToString, True)
            If relationenInfos IsNot Nothing Then
                For Each relationInfo As GcfMetaRelationenInfo In relationenInfos
                    _tempGcfTables.Add(relationInfo.Table)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Gibt Spalte mit Sortierreihenfolge aus Relationen als Schlüsselspalte an Dialoginfo weiter.
        ''' </summary>
        ''' <param name="dlgInfo">GcfDialogInfo</param>
        ''' <remarks>15.04.10</remarks>
        Private Sub InitDialogInfo(ByRef dlgInfo As GcfDialogInfo)
            ' Overwrites the dialog's key column with the Value of the PrimaryKey meta relation
            ' for the dialog's table; without such a relation the value read from the dialog row
            ' stays.
            Dim keyColumnInfo = GetMetaRelationenInfo(dlgInfo.Tabelle, GcfMetaRelationenInfo.Keys.PrimaryKey.ToString)
            If keyColumnInfo IsNot Nothing Then
                dlgInfo.Schluesselspalte = keyColumnInfo.Value.ToString
            End If
        End Sub

        Public Function GetDialogInfo(id As Long) As GcfDialogInfo
            Dim dlgInfo As GcfDialogInfo
            Dim dialog As DataRow
            ' Unlike the string overloads, a missing ID throws with the ID and file name instead
            ' of returning Nothing.
            dialog = GetRowByFilter(Subjects.Dialog, String.Format("ID = {0}", id))
            If dialog IsNot Nothing Then
                dlgInfo = New GcfDialogInfo(dialog)
                InitDialogInfo(dlgInfo)
                Return dlgInfo
            Else
                Throw New Exception(String.Format(Resources.Resources.ERR_0050, id, FileName))
            End If

        End Function

#End Region

#Region " GCF Infos "
        Public Function GetDialogInfo(tableName As String) As GcfDialogInfo Implements IGcfInfo.GetDialogInfo
            ' An empty condition selects the dialog whose Condition is null or empty.
            Return GetDialogInfo(tableName, "")
        End Function

        Public Function GetDialogInfo(tableName As String, condition As String) As GcfDialogInfo Implements IGcfInfo.GetDialogInfo
            Dim dlgInfo As GcfDialogInfo = Nothing
            Dim dialog As DataRow
            ' ISNULL(Condition, c) = c matches rows whose Condition equals c or is null. With c
            ' empty, rows with Condition null or '' match; with c = 'X', rows with Condition 'X'
            ' or null match, and the first in view order wins.
            Dim filter = String.Format("Tabelle = {0} AND ISNULL(Condition,{1}) = {2}", DataBase.Hq(tableName), DataBase.Hq(condition), DataBase.Hq(condition))
            dialog = GetRowByFilter(Subjects.Dialog, filter)
            If dialog IsNot Nothing Then
                dlgInfo = New GcfDialogInfo(dialog)
                InitDialogInfo(dlgInfo)
            End If
            Return dlgInfo
        End Function

        Public Function GetDialogInfoByGrafikTable(tableName As String) As GcfDialogInfo
            Dim dlgInfo As GcfDialogInfo = Nothing
            Dim dialog As DataRow
            ' Same rule as the table lookup, but keyed on Grafiktabelle and restricted to dialogs
            ' with a null or empty Condition.
            Dim filter = String.Format("Grafiktabelle = {0} AND ISNULL(Condition,{1}) = {2}", DataBase.Hq(tableName), DataBase.Hq(""), DataBase.Hq(""))
            dialog = GetRowByFilter(Subjects.Dialog, filter)
            If dialog IsNot Nothing Then
                dlgInfo = New GcfDialogInfo(dialog)
                InitDialogInfo(dlgInfo)
            End If
            Return dlgInfo
        End Function

        Public Function GetDialogInfoWithCondition(tableName As String, subSelectionName As String) As GcfDialogInfo
            ' Receives the table's dialogs whose Condition is non-empty or null; Nothing means no
            ' dialog is configured for the table.
            Dim dialogInfos = GetDefaultViewByTableName(Subjects.Dialog, tableName)
            If dialogInfos.IsNull Then
                Return Nothing
            End If

            ' A single dialog without a condition is returned directly by its ID, with no look at
            ' the data.
            If dialogInfos.Count = 1 Then
                If dialogInfos.Item(0).GetTrimmedRecValueS("Condition").IsEmpty(True) Then
                    Return GetDialogInfo(CInt(dialogInfos.Item(0).GetTrimmedRecValueS("ID").ConvertTo(Of Integer)(-1)))
                End If
            End If

            'wenn Condition gesetzt sind dann muss Spalte mit dieser DoF den richtigen Dialog liefern
            Dim datagis = ApplicationInfoDev.GetInfoDev.DataGis
            ' Conditions are tested against the named sub-selection when it is given and open,
            ' otherwise against the current selection's data.
            Dim data = If(subSelectionName IsNot Nothing AndAlso datagis.Table(subSelectionName).Open,
                          datagis.Table(subSelectionName).GetDataTable(), datagis.Selection.Data)

            Dim possibleDialogIDs As New List(Of Long)

            Dim num = data.Rows.Count
            Dim listOfConditions As New List(Of String)

            ' Each dialog's Condition becomes the RowFilter of the data's DefaultView. The dialog
            ' qualifies only if every row passes: with 5 selected rows, a condition keeping 5
            ' qualifies and one keeping 3 does not. An empty condition keeps all rows, and with 0
            ' rows every dialog qualifies. The last condition tried stays on the data's
            ' DefaultView.
            For Each row As DataRowView In dialogInfos
                Dim condition = row.GetTrimmedRecValueS("Condition")
                data.DefaultView.RowFilter = condition
                listOfConditions.Add(condition)
                If data.DefaultView.Count = num Then
                    'Zeile passgenau
                    Dim DialogId = row.Get(Of Long)("ID", -1)
                    If DialogId <> -1 Then
                        possibleDialogIDs.Add(DialogId)
                    End If
                End If
            Next

            ' With several matches the first in the dialog view's order is used, the same as with
            ' one.
            If possibleDialogIDs.Count = 1 Then
                Return GetDialogInfo(possibleDialogIDs.First)
            ElseIf possibleDialogIDs.Count = 0 Then
                Return Nothing
            ElseIf possibleDialogIDs.Count > 1 Then
                ' es finden sich mehrere Dialoge
                Return GetDialogInfo(possibleDialogIDs.First)
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Liest Control mit übergebener ID aus
        ''' </summary>
        ''' <param name="id">ID des Controls</param>
        ''' <returns>Objekt der Infoklasse</returns>
        ''' <remarks>31.03.09</remarks>
        Public Function GetControlInfo(id As Long) As GcfControlInfo
            Dim controlInfo As GcfControlInfo
            Dim control As DataRow
            ' Rows with DialogID -1 are excluded, and a missing ID returns Nothing rather than
            ' throwing.
            control = GetRowByFilter(Subjects.Control, String.Format("ID = {0} AND DialogID <> -1", id))
            If control IsNot Nothing Then
                controlInfo = New GcfControlInfo(control)
                Return controlInfo
            End If
            Return Nothing
        End Function

        Public Function GetDialogInfos() As GcfDialogInfo() Implements IGcfInfo.GetDialogInfos
            ' Only positive dialog IDs count; this returns Nothing rather than an empty array when
            ' none exist.
            Return GetDialogInfos("ID > 0")
        End Function

        Public Function GetDialogInfos(onlyMainTbl As Boolean) As GcfDialogInfo() Implements IGcfInfo.GetDialogInfos
            ' The Boolean formats as True or False, which the DataView expression parser reads as
            ' a boolean literal.
            Return GetDialogInfos(String.Format("ID > 0 AND HauptDialog={0}", onlyMainTbl))
        End Function

        Public Function GetControlInfosByFunktionValue(ctlInfo As GcfControlInfo, type As IGcfControlInfo.ItemNameEnum, value As String) As GcfControlInfo() Implements IGcfInfo.GetControlInfosByFunktionValue

            'für Permissions
            Dim ctls As GcfControlInfo() = Nothing
            Dim ctlsCount As Integer = -1
            ' The LIKE pattern is only a coarse pre-filter: '*type=Ab*' also matches "type=Abc".
            ' Each candidate is therefore checked again with an exact, case-insensitive comparison
            ' of its item value. The calling control itself and controls with IDs of 0 or below
            ' are never returned.
            Dim c = DirectCast(Me.GetControlInfos(String.Format("DialogID={0} AND ID <> {1} AND Funktion LIKE '*{2}={3}*'", ctlInfo.DialogId, ctlInfo.Id, type, value)), GcfControlInfo())

            If c IsNot Nothing Then
                For Each ctl In c
                    If ctl.GetFunktionItemValue(type).IsEqual(value, True) Then
                        ctlsCount += 1
                        ' The array grows by one per exact match; when nothing matches the result
                        ' is Nothing, not an empty array.
                        ReDim Preserve ctls(ctlsCount)
                        ctls(ctlsCount) = ctl
                    End If
                Next
            End If
            Return ctls
        End Function

        ''' <summary>
        ''' Liest alle Controls mit Selektion-Typ oder Container-Typ mit der Dialog-ID und der Parent-ID aus.
        ''' </summary>
        ''' <param name="dialogId">Dialog-ID</param>
        ''' <param name="parentControlId">Parent-ID</param>
        ''' <returns>Feld mit Objekten der Infoklasse</returns>
        ''' <remarks>07.08.09</remarks>
        Public Function GetSelectionAndContainerControlInfos(dialogId As Long, parentControlId As Long) As GcfControlInfo()
            ' A parent ID of 0 also takes controls with a null parent, giving for dialog 7 the
            ' filter "DialogID=7 And (ParentControlID=0  Or ParentControlID Is Null)".
            Dim filter As String = String.Format("DialogID={0} And (ParentControlID={1} {2})", dialogId, parentControlId,
                                                                    If(parentControlId = 0, " Or ParentControlID Is Null", ""))

            ' Restricts the result to the six container and selection types, so edit boxes, labels
            ' and buttons under the same parent are left out.
            Return DirectCast(GetControlInfos(filter & String.Format(" AND (Typ = '{0}' OR Typ = '{1}' OR Typ = '{2}' OR Typ = '{3}' OR Typ = '{4}' OR Typ = '{5}')",
                                                CTL_DOCUMENTBOX, CTL_DIALOGBOX, CTL_LINKBOX, CTL_TABBOX, CTL_TABBOXPAGE, CTL_GROUPBOX)), GcfControlInfo())
        End Function

        ''' <summary>
        ''' Liest alle Controls mit der übergebenen Dialog- und Parent-ID aus.
        ''' </summary>
        ''' <param name="dialogId">Dialog-ID</param>
        ''' <param name="parentControlId">Parent-ID</param>
        ''' <returns>Feld mit Objekten der Infoklasse</returns>
        ''' <remarks>04.04.09</remarks>
        Public Function GetControlInfos(dialogId As Long, parentControlId As Long) As GcfControlInfo()
            ' Same parent rule as the selection variant but with no restriction on the control
            ' type.
            Return DirectCast(Me.GetControlInfos(String.Format("DialogID={0} AND (ParentControlID={1} {2})",
                                                    dialogId, parentControlId, If(parentControlId = 0, " Or ParentControlID Is Null", ""))), GcfControlInfo())
        End Function

        ''' <summary>
        ''' Liest Controls mit übergebenem Filter aus
        ''' </summary>
        ''' <param name="filter">Filterausdruck</param>
        ''' <returns>Feld mit Objekten der Infoklasse</returns>
        ''' <remarks>30.03.09</remarks>
        Public Function GetControlInfos(filter As String) As IGcfControlInfo() Implements IGcfInfo.GetControlInfos
            ' Hides reserved controls with IDs of 0 or below.
            Return GetControlInfos(filter, False)
        End Function

        Public Shadows Function GetGcfPath() As String Implements IGcfInfo.GetGcfPath
            Return Path
        End Function

        ''' <summary>
        ''' Liest Controls mit übergebenem Filter aus
        ''' </summary>
        ''' <param name="filter">Filterausdruck</param>
        ''' <returns>Feld mit Objekten der Infoklasse</returns>
        ''' <remarks>30.03.09</remarks>
        Public Function GetControlInfos(filter As String, showNegativeIDs As Boolean) As GcfControlInfo()
            Dim controlInfos As GcfControlInfo()
            Dim controls As DataView
            Dim ctlInfosCount As Long = -1L

            'Abfrage, ob negative Control-IDs angezeigt werden sollen.
            'Diese werden verwendet, um die reservierten Felder auszublenden.
            If Not showNegativeIDs Then
                ' The ID>0 clause is appended to the caller's filter, so "DialogID=3" becomes
                ' "DialogID=3 AND ID>0" and an empty filter becomes "ID>0".
                If filter.Trim() = "" Then
                    filter = filter & "ID>0"
                Else
                    filter = filter & " AND ID>0"
                End If
            End If

            controls = GetViewByFilter(Subjects.Control, filter)
            ' The sort is set on the Control table's shared DefaultView and stays in effect for
            ' later lookups on that table.
            controls.Sort = "Sortierung, ID"
            If controls IsNot Nothing Then
                If controls.Count = 0 Then
                    Return Nothing
                Else
                    ' The array is sized to the filtered count and filled in Sortierung, ID order;
                    ' an empty result is Nothing, which the DirectCast callers pass on unchanged.
                    ReDim controlInfos(controls.Count - 1)
                    For Each control As DataRowView In controls
                        ctlInfosCount += 1
                        controlInfos(ctlInfosCount) = New GcfControlInfo(control.Row)
                    Next
                    Return controlInfos
                End If
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Liest Controls mit übergebener Dialog-ID, Parent-ID und übergebenem Typ sowie die Untersten (nur eine Ebene) aus.
        ''' </summary>
        ''' <param name="dialogId">Dialog-ID</param>
        ''' <param name="ctlTyp">Control-Typ</param>
        ''' <returns>Feld mit Objekten der Infoklasse</returns>
        ''' <remarks>30.03.09</remarks>
        Public Function GetControlInfosByTyp(dialogId As Long, ctlTyp As String) As GcfControlInfo()
            ' Takes only controls whose ParentControlID is below 1, so nested controls of the same
            ' type are left out.
            Return DirectCast(GetControlInfos(String.Format("DialogID = {0} AND ParentControlID < 1 AND Typ = '{1}'", dialogId, ctlTyp)), GcfControlInfo())
        End Function

        ''' <summary>
        ''' Liest Controls mit dem übergebenen Typ aus.
        ''' </summary>
        ''' <param name="ctlTyp">Control-Typ</param>
        ''' <returns>Feld mit Objekten der Infoklasse</returns>
        ''' <remarks>27.08.10</remarks>
        Public Function GetControlInfosByTyp(ctlTyp As String) As GcfControlInfo()
            Return DirectCast(GetControlInfos(String.Format(" Typ = '{0}'", ctlTyp)), GcfControlInfo())
        End Function

        ''' <summary>
        ''' Liest Controls mit übergebener Dialog-ID und übergebenem Typ aus.
        ''' </summary>
        ''' <param name="dialogId">Dialog-ID</param>
        ''' <param name="ctlTyp">Control-Typ</param>
        ''' <returns>Feld mit Objekten der Infoklasse</returns>
        ''' <remarks>05.04.11</remarks>
        Public Function GetAllControlInfosByTyp(dialogId As Long, ctlTyp As String) As GcfControlInfo()
            ' Unlike the overload with a parent limit, controls of every nesting level are
            ' returned.
            Return DirectCast(GetControlInfos(String.Format("DialogID = {0} AND Typ = '{1}'", dialogId, ctlTyp)), GcfControlInfo())
        End Function

        ''' <summary>
        ''' Liest Style mit übergebenem Namen aus
        ''' </summary>
        ''' <param name="styleName"></param>
        ''' <returns>Objekt der Infoklasse</returns>
        ''' <remarks>30.03.09</remarks>
        Public Function GetStyleInfo(styleName As String) As GcfStyleInfo
            Dim style As DataRowView
            Dim styles As DataView
            ' Returns the first style whose name matches case-insensitively, or Nothing when none
            ' does.
            Dim filter = "Name=" & DataBase.Hq(styleName)

            styles = GetViewByFilter(Subjects.Style, filter)
            styles.Sort = "Name"
            If styles Is Nothing Then
                Return Nothing
            Else
                If styles.Count = 0 Then
                    Return Nothing
                Else
                    style = styles.Item(0)
                    Dim infoRow = style.Row
                    Return New GcfStyleInfo(infoRow)
                End If
            End If
        End Function

        Public Function GetDeveloperMenuInfos() As DataView Implements IGcfInfo.GetDeveloperMenuInfos
            Dim menus As DataView
            Dim infos As List(Of GcfDeveloperMenuInfo)
            ' Returns the DevMenu table's shared DefaultView with all rows sorted by ID, or
            ' Nothing when the table is empty. A later DevMenu lookup changes the same view.
            menus = GetViewByFilter(Subjects.DevMenu, "")
            menus.Sort = "ID"
            If menus Is Nothing Then
                Return Nothing
            Else
                If menus.Count = 0 Then
                    Return Nothing
                Else
                    infos = New List(Of GcfDeveloperMenuInfo)
                    For Each menu As DataRowView In menus
                        infos.Add(New GcfDeveloperMenuInfo(menu.Row))
                    Next
                    Return menus
                End If
            End If
        End Function

        Public Function GetApplicationInfo() As GcfApplicationInfo Implements IGcfInfo.GetApplicationInfo
            Dim app As DataRow
            Dim appTable As DataTable
            ' Uses the first row as the application record. If the table is empty, a row with ID 1
            ' is added to the DataSet, so even reads such as AppName or HasHistory can create it
            ' in memory.
            appTable = DataSet.Tables("Application")
            If appTable.Rows.Count > 0 Then
                app = appTable.Rows(0)
            Else
                app = appTable.NewRow()
                app.Item("ID") = 1
                appTable.Rows.Add(app)
            End If
            Return New GcfApplicationInfo(app)
        End Function

        Public Function AddControlInfo(dialogId As Integer) As GcfControlInfo Implements IGcfInfo.AddControlInfo
            Dim newId As Long
            Dim orderId As Byte
            Dim control As DataRow
            ' The new ID is the table maximum plus one, for example 13 after 12. A result of 0,
            ' which happens when the highest existing ID is -1, returns Nothing and adds no row.
            newId = GetNewId(Subjects.Control)
            If newId = 0 Then
                Return Nothing
            End If
            ' The sort position puts the new control after the dialog's existing controls; the row
            ' goes only into the DataSet.
            orderId = GetSortierId(dialogId)
            control = DataSet.Tables("Control").NewRow()
            control.Item("ID") = newId
            control.Item("Sortierung") = orderId
            control.Item("DialogID") = dialogId
            DataSet.Tables("Control").Rows.Add(control)

            Return New GcfControlInfo(control)
        End Function

        Public Function AddDialogInfo() As GcfDialogInfo Implements IGcfInfo.AddDialogInfo
            Dim newId As Integer
            Dim dialog As DataRow
            ' Same ID rule as for controls; new dialogs get HasReport and Deletable set to True
            ' and nothing else besides the ID.
            newId = GetNewId(Subjects.Dialog)
            If newId = 0 Then
                Return Nothing
            End If
            dialog = DataSet.Tables("Dialog").NewRow()
            dialog.Item("ID") = newId

            'Felder mit Defaultwerten auffüllen
            dialog.Item("HasReport") = True
            dialog.Item("Deletable") = True
            DataSet.Tables("Dialog").Rows.Add(dialog)
            Return New GcfDialogInfo(dialog)
        End Function

        Public Function GetDeveloperMakroInfos() As GcfDeveloperMakroInfo() Implements IGcfInfo.GetDeveloperMakroInfos
            Dim makros As GcfDeveloperMakroInfo()
            Dim makrosCount As Integer = -1
            Dim view = GetViewByFilter(Subjects.DeveloperMakro, String.Empty)
            ' Nothing is returned for an empty table; otherwise the array follows the Sortierung
            ' order set just below.
            If view.IsNull OrElse view.Count = 0 Then
                Return Nothing
            End If

            view.Sort = "Sortierung"
            ReDim makros(view.Count - 1)

            For Each row As DataRowView In view
                makrosCount += 1
                makros(makrosCount) = New GcfDeveloperMakroInfo(row.Row)
            Next

            Return makros
        End Function

        Public Function GetListValues(listId As Long) As IEnumerable(Of ListBoxItem) Implements IGcfInfo.GetListValues
            ' Entries are selected by their listID and ordered by Sort, then Value.
            Dim filter As String = String.Format("listID={0}", listId.ToString())
            Dim listValues As DataView = GetViewByFilter(Subjects.ListValue, filter)
            listValues.Sort = String.Format("{0},{1}", "Sort", "Value")
            Dim valueList As New List(Of ListBoxItem)
            ' No entries for the list yields Nothing rather than an empty sequence.
            If listValues.IsNull OrElse listValues.Count = 0 Then
                Return Nothing
            End If

            For Each listValue As DataRowView In listValues
                Dim item = New ListBoxItem
                ' A null Value becomes "", and a null Text falls back to the Value, so a row with
                ' Value 3 and no Text shows "3".
                If listValue("Value") Is DBNull.Value Then
                    item.Value = ""
                Else
                    item.Value = listValue("Value").ToString()
                End If

                If listValue("Text") Is DBNull.Value Then
                    item.Text = item.Value
                Else
                    item.Text = listValue("Text").ToString()
                End If
                valueList.Add(item)
            Next
            Return valueList
        End Function

        Public Function AddMetaRelationenInfo(tableName As String, key As String, value As String) As GcfMetaRelationenInfo Implements IGcfInfo.AddMetaRelationenInfo
            Dim relations As DataRow
            ' Any empty argument, and in VB also Nothing, which compares equal to "", returns
            ' Nothing without adding a row. The new row lives only in the DataSet until written.
            If tableName = "" OrElse key = "" OrElse value = "" Then
                Return Nothing
            End If
            relations = DataSet.Tables("MetaRelationen").NewRow()
            relations.Item("Table") = tableName
            relations.Item("Key") = key
            relations.Item("Value") = value
            DataSet.Tables("MetaRelationen").Rows.Add(relations)
            Return New GcfMetaRelationenInfo(relations)
        End Function

        ''' <summary>
        ''' Liest alle Eintraege der Metarelationentabelle eines cfg aus
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMetaRelationenInfos() As GcfMetaRelationenInfo() Implements IGcfInfo.GetMetaRelationenInfos
            Dim relationenInfos As List(Of GcfMetaRelationenInfo)
            ' When the table is empty, it is seeded with one PrimaryKey relation per positive
            ' dialog, taken from the dialog's own key column. This works because InitDialogInfo
            ' finds no relation yet and keeps the row value.
            Dim relations = GetViewByFilter(Subjects.MetaRelationen, "")
            If relations Is Nothing Then
                Return Nothing
            End If

            If relations.Count = 0 Then
                'Neusortierung der Dialoge auf Basis von Schluesselspalte aus GcfDialoginfo.
                For Each dlgInfo In If(GetDialogInfos(), New GcfDialogInfo() {})
                    AddMetaRelationenInfo(dlgInfo.Tabelle, GcfMetaRelationenInfo.Keys.PrimaryKey.ToString, dlgInfo.Schluesselspalte)
                Next

                ' Only here is the MetaRelationen table written to the database. The view is then
                ' read again, and if still empty, for example with no dialogs or no key columns
                ' set, Nothing is returned.
                DataBase.UpdateDataTable(DataSet.Tables("MetaRelationen"))
                relations = GetViewByFilter(Subjects.MetaRelationen, "")

                If relations.IsNull OrElse relations.Count = 0 Then
                    Return Nothing
                End If
            End If

            relationenInfos = New List(Of GcfMetaRelationenInfo)
            For Each relation As DataRowView In relations
                relationenInfos.Add(New GcfMetaRelationenInfo(relation.Row))
            Next

            Return relationenInfos.ToArray
        End Function

        Public Function GetMetaRelationenInfosByKeysValues(key As String, value As Boolean) As GcfMetaRelationenInfo()
            ' With True only Value 'True' matches; with False the rows with Value 'False', '' or
            ' null match. The placeholders are filled after the optional clause is added, so both
            ' cases share one format call.
            Dim filter = "Key= {0} And (Value = {1} "
            If Not value Then
                filter &= " Or Value = " & CynoDor.Data.ADO.Tools.HQ("") & " Or Value  Is Null"
            End If
            filter &= ")"
            filter = String.Format(filter, CynoDor.Data.ADO.Tools.HQ(key), HQ(value.ToString))
            Return GetMetaRelationenInfosByFilter(filter)
        End Function

        Public Function GetMetaRelationenInfosByKeysValues(key As String, value As String) As GcfMetaRelationenInfo()
            ' Matches the Value exactly, with none of the null or empty handling of the Boolean
            ' overload.
            Return GetMetaRelationenInfosByFilter($"{NameOf(TableMetaRelationen.Key)}= {HQ(key)} And {NameOf(TableMetaRelationen.Value)} = {HQ(value)} ")
        End Function

        Public Function GetMetaRelationenTablesByKeyValue(key As GcfMetaRelationenInfo.Keys, value As Boolean) As List(Of String)
            Dim tableList = New List(Of String)
            ' Returns an empty list rather than Nothing when nothing matches; a null Table value
            ' would make CStr throw.
            Dim view = Me.GetViewByFilter(Gcf.Subjects.MetaRelationen, $"{NameOf(TableMetaRelationen.Key)}= {HQ(key.ToString)} And {NameOf(TableMetaRelationen.Value)} = {HQ(value.ToString)} ")
            If Not (view.IsNull OrElse view.Count = 0) Then
                For Each rowView As DataRowView In view
                    tableList.Add(CStr(rowView("Table")))
                Next
            End If
            Return tableList
        End Function

        Private Function GetMetaRelationenInfosByFilter(filter As String) As GcfMetaRelationenInfo()
            Dim relationenInfos As List(Of GcfMetaRelationenInfo)
            Dim relations = GetViewByFilter(Subjects.MetaRelationen, filter)
            ' Nothing is returned for no match, so callers must check before iterating.
            If relations.IsNull OrElse relations.Count = 0 Then Return Nothing

            relationenInfos = New List(Of GcfMetaRelationenInfo)
            For Each relation As DataRowView In relations
                relationenInfos.Add(New GcfMetaRelationenInfo(relation.Row))
            Next
            Return relationenInfos.ToArray
        End Function

        Public Function GetSynchronTable() As String
            Dim tableName As String = Nothing
            ' No synchronization relation returns Nothing, one returns its table, and more than
            ' one throws.
            Dim relationenInfos = GetMetaRelationenInfosByKeysValues(GcfMetaRelationenInfo.Keys.Synchronisation.ToString, True)
            If relationenInfos IsNot Nothing Then
                If relationenInfos.Length > 1 Then
                    Throw New Exception(ApplicationInfoDev.GetInfo.AppName & ": In der gcf sind mehrere Synchronisations-Starttabellen konfiguriert!")
                End If
                tableName = relationenInfos(0).Table
            End If
            Return tableName
        End Function


        Public Function GetMetaRelationenInfo(table As String, key As String) As GcfMetaRelationenInfo Implements IGcfInfo.GetMetaRelationenInfo
            Dim relations As DataRow
            ' Returns the first relation matching both table and key, or Nothing.
            relations = GetRowByFilter(Subjects.MetaRelationen, String.Format("{0} = {1} AND {2} = {3}", "Table", HQ(table), "Key", HQ(key)))
            If relations IsNot Nothing Then
                Return New GcfMetaRelationenInfo(relations)
            Else
                Return Nothing
            End If
        End Function

        Public Function GetTextLabelTables(datagis As IGisData) As List(Of String) Implements IGcfInfo.GetTextLabelTables
            ' The list is built on the first call with the given data source and cached; later
            ' calls return it and ignore their argument.
            If _textLabelTables Is Nothing Then
                _textLabelTables = New List(Of String)
                Dim daten = GisExtensions.ToMIDataGis(datagis)

                Try
                    'TextLabelTabellen:
                    'Gruppe der Bezugstabelle suchen; die Tabellen enthaltenen Tabellen ermitteln,
                    'dann zur Auswahl in der Datenbank suchen
                    Dim tmp2 = daten.CreateTempTable("CFG_METARELATIONEN", "tmpGcfRelationen",
                                            $"{NameOf(TableMetaRelationen.Key)}={daten.HandleQuotes("TextLabel")} AND {NameOf(TableMetaRelationen.Value)}={daten.HandleQuotes("True")}")
                    Dim textLabelTables = tmp2.GetDataTable

                    If textLabelTables.IsNotNull Then

                        ' Finds the group of the first main dialog's table by joining Gruppen and
                        ' Relationen; this needs at least one dialog with HauptDialog set.
                        Dim gruppenID = daten.Table("Gruppen").ExecuteScalar(
                            $"SELECT {NameOf(TableGruppen.Gruppen_id)} FROM Gruppen, Relationen " &
                            $"WHERE Gruppen.Gruppen_ID = Relationen.Gruppen_ID AND Relationen.Tabelle = {daten.HandleQuotes(GetDialogInfos(True).First.Tabelle)}", True)

                        ' Loads every relation of that group into a second temp table; the group
                        ' ID goes into the filter unquoted.
                        Dim m = daten.CreateTempTable("relationen", "tmpRelationen", $"{NameOf(TableGruppen.Gruppen_id)}={gruppenID} ")
                        Dim dt = m.GetDataTable

                        For Each row As DataRow In textLabelTables.Rows
                            Dim table = row.GetTrimmedRecValueS("Table")
                            ' A TextLabel table is added only if it also belongs to the main
                            ' dialog's group, and Contains keeps each name once.
                            dt.DefaultView.RowFilter = $"{NameOf(RelationenFields.Tabelle)}={HQ(table)}"
                            For Each row1 As DataRowView In dt.DefaultView
                                Dim tab = row1.GetTrimmedRecValueS(NameOf(RelationenFields.Tabelle))
                                If Not _textLabelTables.Contains(tab) Then
                                    _textLabelTables.Add(tab)
                                End If
                            Next
                        Next
                    End If
                Finally
                    ' Both temp tables are closed by name whether or not the queries succeeded.
                    daten.Table("tmpRelationen").Close()
                    daten.Table("tmpGcfRelationen").Close()
                End Try
            End If

            Return _textLabelTables
        End Function

        ''' <summary>
        ''' Speichert aktuelles Gcf-Objekt unter übergebenen Pfad (cft oder gcf)
        ''' </summary>
        ''' <param name="path">Zielpfad</param>
        ''' <remarks>25.05.09</remarks>
        Public Sub SaveAS(path As String)
            Dim db As AccDatabase
            Dim up As UpgradeDeveloperMdb
            ' The target database settings are made first; the content comes from one of the two
            ' branches below.
            db = New AccDatabase(New AccSettings(path))

            'Vorlage in die Zieldatei kopieren
            If PathExtension = Gcf.EXT_CFG OrElse PathExtension Is Nothing Then
                ' For a .cfg source or a missing file, the empty template is extracted to the
                ' target and the in-memory DataSet is written into it. If extraction fails,
                ' nothing is written and no error is raised.
                If Resource.ExtractResource("Access2000.mdb", path) Then
                    'Template ver. kopiert
                    'Datenbank aktuell auf die neueste Version bringen
                    up = New UpgradeDeveloperMdb(db, True, False)
                    db.UpdateDataSet(DataSet)
                End If
            ElseIf PathExtension = Gcf.EXT_GCF Then
                ' For a .gcf source, the file is copied over the target, replacing it, and the
                ' in-memory DataSet is then written on top, so unsaved changes reach the copy. A
                ' new temporary GCF also takes this branch because its path ends in .gcf.
                File.Copy(Me.Path, path, True)
                db.UpdateDataSet(DataSet)
            Else
                Throw New [Shared].Error.InfoException(Resources.Resources.ERR_0051)
            End If
        End Sub

        ''' <summary>
        ''' Entfernt die temporäre Gcf-Datei
        ''' </summary>
        ''' <remarks>9.3.09</remarks>
        Public Sub CleanUp()
            ' Only files created by InitNewGcf are deleted; delete errors, such as a file still in
            ' use, are swallowed.
            If Temporary Then
                If File.Exists(Path) Then
                    Try
                        File.Delete(Path)
                    Catch
                    End Try
                End If
            End If
        End Sub

#End Region ' private Methoden

#Region " private Methoden "
        ''' <summary>
        ''' Öffnet Datenbank und stellt besitzt Dataset. Datenbank muss aktuell sein!
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function InitFromMdb() As Boolean
            ' Opens an existing file and refuses it if it is not at the current schema version; it
            ' does not upgrade it.
            Temporary = False
            _dataBase = New AccDatabase(New AccSettings(Path))
            Dim up As New UpgradeDeveloperMdb(_dataBase, True, False)
            If Not up.IsUpToDate Then
                Throw New Exception(String.Format(Resources.Resources.ERR_0052, Path))
            End If

            Return True
        End Function

        ''' <summary>
        ''' Erzeugt Temp-Gcf mit leerer Datenbank
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitNewGcf()
            ' GetTempFileName creates a zero-byte .tmp file; only its name is reused with the .gcf
            ' extension in the same folder, for example tmp1234.tmp becomes tmp1234.gcf. The .tmp
            ' file is removed in the Finally block.
            Dim tmpGcfPath As String = Nothing

            Try
                Temporary = True
                'Temp-Datei erzeugen
                tmpGcfPath = System.IO.Path.GetTempFileName
                _path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(tmpGcfPath),
                                                System.IO.Path.GetFileNameWithoutExtension(tmpGcfPath) & EXT_GCF)
                'GCF-Template initialisieren
                _dataBase = New AccDatabase(New AccSettings(Path))
                ' After extraction the file exists, so FileName is no longer empty and later reads
                ' treat this GCF like a loaded one.
                If Resource.ExtractResource("Access2000.mdb", Path) Then
                    'Template ver. kopiert
                    'Datenbank aktuell auf die neueste Version bringen
                    Dim up As New UpgradeDeveloperMdb(_dataBase, False, False)

                    'Initialisierung des Datasets
                    _dataSet = _dataBase.GetDataSet()
                    DataTools.SetNumericDefaultValues(DataSet)
                    ' Default styles are added only for new GCFs and stay in memory until saved.
                    AddDefaultStyleTable()
                End If
            Finally
                Try
                    If tmpGcfPath IsNot Nothing Then
                        File.Delete(tmpGcfPath)
                    End If
                Catch
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Erzeugt in der Styletabelle Standardstyles
        ''' </summary>
        ''' <remarks>06.06.11</remarks>
        Private Sub AddDefaultStyleTable()
            ' -1 means "leave the column unset": Ueberschrift gets font size 10 and red 100, and
            ' the colour styles set only their own channel to 255.
            AddDefaultStyleRow("Hauptmerkmal", -1, True, False, False, -1, -1, -1)
            AddDefaultStyleRow("Ueberschrift", 10, True, False, False, 100, -1, -1)
            AddDefaultStyleRow("Rot", -1, True, False, False, 255, -1, -1)
            AddDefaultStyleRow("Gruen", -1, True, False, False, -1, 255, -1)
            AddDefaultStyleRow("Blau", -1, True, False, False, -1, -1, 255)
        End Sub

        ''' <summary>
        ''' Erzeugt eine Zeile in der Styletabelle
        ''' </summary>
        ''' <since>06.06.11</since>
        Private Sub AddDefaultStyleRow(name As String, fontSize As Single, fontBold As Boolean, fontItalic As Boolean, fontUnderline As Boolean, colorRed As Single, colorGreen As Single, colorBlue As Single)
            Dim dt As DataTable = DataSet.Tables("Style")
            Dim dr As DataRow

            dr = dt.NewRow()
            dr.Item("Name") = name
            ' The -1 sentinel leaves the column at its DataSet default instead of storing -1.
            If fontSize <> -1 Then
                dr.Item("FontSize") = fontSize
            End If
            dr.Item("FontBold") = fontBold
            dr.Item("FontItalic") = fontItalic
            dr.Item("FontUnderline") = fontUnderline
            If colorRed <> -1 Then
                dr.Item("ColorRed") = colorRed
            End If
            If colorGreen <> -1 Then
                dr.Item("ColorGreen") = colorGreen
            End If
            If colorBlue <> -1 Then
                dr.Item("ColorBlue") = colorBlue
            End If
            ' The column name is the CTL_LABEL text, "Label"; both it and Editor are set True for
            ' every default style.
            dr.Item(Gcf.CTL_LABEL) = True
            dr.Item("Editor") = True
            dt.Rows.Add(dr)
        End Sub

        Private Function GetNewId(subject As Subjects) As Integer
            ' The table name is the member name, so Subjects.Control reads the "Control" table.
            Dim table = System.Enum.GetName(subject.GetType(), subject)

            ' An empty table starts at 1. List values use the highest ListID because a list is a
            ' group of rows, so a highest ListID of 4 gives the new list 5.
            If DataSet.Tables(table).Rows.Count = 0 Then
                Return 1
            Else
                If subject = Subjects.ListValue Then
                    Return CInt(DataSet.Tables(table).Compute("Max(ListID)", "")) + 1
                Else
                    Return CInt(DataSet.Tables(table).Compute("Max(ID)", "")) + 1
                End If
            End If
        End Function

        Private Function GetSortierId(dlgId As Int32) As Byte
            Dim view As DataView
            view = New DataView(DataSet.Tables("Control"))
            ' With an empty Control table the position is 1. Otherwise it is the dialog's control
            ' count plus one: 3 controls give 4 and none give 1. The Byte conversion throws
            ' OverflowException once a dialog has 255 controls.
            If view.Count > 0 Then
                view.RowFilter = "DialogID=" & dlgId
                Return CType(view.Count + 1, Byte)
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Liest Zeile mit angegebenem Filter von der ensprechenden Tabelle aus
        ''' </summary>
        ''' <param name="subject">Identifiziert die Tabelle</param>
        ''' <param name="filter">Filter</param>
        ''' <returns>DataRow mit Ergebnis. Nothing wenn nichts gefunden</returns>
        ''' <remarks>30.03.09</remarks>
        Private Function GetRowByFilter(subject As Subjects, filter As String) As DataRow
            'DataTable wählen
            Dim tableName As String = System.Enum.GetName(subject.GetType(), subject)
            'DataTable auf Nothing prüfen
            If IsNothing(DataSet.Tables(tableName)) Then
                Throw New InvalidOperationException(String.Format(Resources.Resources.DLG_0219, tableName))
            End If
            'Filtern
            DataSet.Tables(tableName).DefaultView.RowFilter = filter
            If DataSet.Tables(tableName).DefaultView.Count = 0 Then
                Return Nothing
            Else
                Return DataSet.Tables(tableName).DefaultView(0).Row
            End If
        End Function


        ''' <summary>
        ''' Liest Zeile mit angegebenem Filter Tablename von der ensprechenden Tabelle aus
        ''' </summary>
        ''' <param name="subject">Identifiziert die Tabelle</param>
        ''' <param name="tablename">tabellenName</param>
        ''' <returns>DataView mit Ergebnis. Nothing wenn nichts gefunden</returns>
        ''' <remarks>23.05.2018</remarks>
        Private Function GetDefaultViewByTableName(subject As Subjects, tablename As String) As DataView
            'DataTable wählen
            Dim dataTableName As String = System.Enum.GetName(subject.GetType(), subject)
            'DataTable auf Nothing prüfen
            If IsNothing(DataSet.Tables(dataTableName)) Then
                Throw New InvalidOperationException(String.Format(Resources.Resources.DLG_0219, dataTableName))
            End If
            'Filtern
            Dim filter As String = $"Tabelle = {DataBase.Hq(tablename)} AND (NOT Condition = {DataBase.Hq("")} OR " &
                                                     $"Isnull(Condition,'Null Column') = 'Null Column')"
            DataSet.Tables(dataTableName).DefaultView.RowFilter = filter
            If DataSet.Tables(dataTableName).DefaultView.Count = 0 Then
                Return Nothing
            Else
                Return DataSet.Tables(dataTableName).DefaultView
            End If
        End Function


        ''' <summary>
        ''' Liest Zeilen mit angegebenem Filter von der entsprechenden Tabelle aus.
        ''' </summary>
        ''' <param name="subject">Kennzeichnet die Tabelle.</param>
        ''' <param name="filter">Filter.</param>
        ''' <returns>DataView zur Anzeige und Bearbeitung der Sichten.Nothing, wenn nichts gefunden.</returns>
        ''' <remarks>28.04.09</remarks>
        Private Function GetViewByFilter(subject As Subjects, filter As String) As DataView
            Dim view As DataView
            'DataTable wählen
            Dim tableName As String = System.Enum.GetName(subject.GetType(), subject)
            'DataTable auf Nothing prüfen
            If IsNothing(DataSet.Tables(tableName)) Then
                Throw New InvalidOperationException(String.Format(Resources.Resources.DLG_0219, tableName))
            End If
            ' The shared DefaultView is returned even when it has no rows, and any earlier filter
            ' on it is replaced.
            view = DataSet.Tables(tableName).DefaultView

            view.RowFilter = filter
            Return view
        End Function

        Private Function GetDialogInfos(filter As String) As GcfDialogInfo()
            Dim dialogInfos() As GcfDialogInfo
            Dim dialogs As DataView
            Dim infosCount As Long = -1L
            dialogs = GetViewByFilter(Subjects.Dialog, filter)
            If dialogs Is Nothing Then
                Return Nothing
            End If
            If dialogs.Count = 0 Then
                Return Nothing
            End If
            ' Each dialog info gets its key column from the meta relations through InitDialogInfo;
            ' no matches return Nothing.
            ReDim dialogInfos(dialogs.Count - 1)
            For Each dialog As DataRowView In dialogs
                infosCount += 1
                dialogInfos(infosCount) = New GcfDialogInfo(dialog.Row)
                InitDialogInfo(dialogInfos(infosCount))
            Next
            Return dialogInfos
        End Function

        ''' <summary>
        ''' Setzt den Zustand des Locks auf 'Bereit'
        ''' </summary>
        Private Sub ResetLock()
            Dim writer As TextWriter = Nothing
            Dim sw As StreamWriter = Nothing
            Dim lockFilePath As String

            ' The lock file is named after the trimmed AppName and lies next to the GCF file.
            Dim fileInfo As New FileInfo(Path)
            lockFilePath = System.IO.Path.Combine(fileInfo.DirectoryName, AppName.Trim & ".lock")
            Try
                ' FileShare.None makes this throw if another process holds the lock file open.
                ' OpenOrCreate does not truncate, so a line of spaces overwrites the start and any
                ' longer earlier content stays after it.
                Dim stm As New FileStream(lockFilePath, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)
                stm.Position = 0

                sw = New StreamWriter(stm)
                writer = TextWriter.Synchronized(sw)
                writer.WriteLine("                                       ") 'Ueberschreibt die Inhalte der Datei

            Finally
                If writer IsNot Nothing Then writer.Close()
                If sw IsNot Nothing Then sw.Close()
            End Try
        End Sub

#End Region ' private Methoden

        ''' <summary>
        ''' Cache for GetTextLabelTables; Nothing until its first call.
        ''' </summary>
        Private _textLabelTables As List(Of String)
    End Class

End Namespace
