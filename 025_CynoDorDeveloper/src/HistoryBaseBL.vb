' Prepares the history table named in the GCF application info so that column changes can be
' recorded. It builds the INSERT template that lists the history columns. CheckHistory also
' migrates a history table in the older layout, one that has a Link column. The migration keeps a
' backup copy, renames and adds columns with MapInfo commands, then rewrites existing rows so that
' records of linked sub-tables carry their parent key in the foreign-key columns.
Option Explicit On
Option Strict On

Imports System.IO
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared.Error
Imports CynoDor.Gis.MapInfo

Friend Class HistoryBaseBL
    Friend mTblName As String
    Friend mCFG As Gcf
    ''' <summary>
    ''' Set once in the constructor from the IGisData passed in; all table access and MapInfo
    ''' commands go through it.
    ''' </summary>
    Friend ReadOnly MiDataGis As CynoDor.Gis.MapInfo.Data
    Friend mAppInfo As GcfApplicationInfo
    ''' <summary>
    ''' When set, Init appends the Name column to the insert column list.
    ''' </summary>
    Friend mEditors() As EditorStruct
    Friend mSqlColumns,
        mSqlInsert As String
    Private mIsInitialized As Boolean
    ''' <summary>
    ''' SQL_UPDATE_TMP starts with a space so several updates can be concatenated into one command
    ''' batch for MiDo.
    ''' </summary>
    Friend Const COL_DATUM = "Datum",
        COL_UHRZEIT = "Uhrzeit",
        COL_PRIMAERSCHLUESSEL = "PrimaerSchluessel",
        COL_PRIMAERSPALTE = "PrimaerSpalte",
        COL_PRIMAERTABELLE = "PrimaerTabelle",
        COL_FREMDSCHLUESSEL = "FremdSchluessel",
        COL_FREMDSPALTE = "FremdSpalte",
        COL_FREMDTABELLE = "FremdTabelle",
        COL_SPALTE = "Spalte",
        COL_WERT_ALT = "Wert_Alt",
        COL_WERT_NEU = "Wert_Neu",
        COL_NAME = "Name",
        SQL_UPDATE_TMP = " UPDATE tmp SET {0}=""{1}"""

    ''' <summary>
    ''' Pairs a column name with a value as strings.
    ''' </summary>
    Friend Structure EditorStruct
        Dim ColName,
            Value As String
    End Structure

    Friend Sub New(ByVal gis As IGisData, ByVal cfg As Gcf)
        mAppInfo = cfg.GetApplicationInfo()
        mTblName = mAppInfo.HistorieTabelle
        mCFG = cfg
        MiDataGis = gis.ToMiDataGis()
    End Sub

    ''' <summary>
    ''' Initialisiert diese Funktion, damit die Spaltenmanipulationen 
    ''' nachvollzogen werden können.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InitHistory()
        InitHistory(False)
    End Sub

    ''' <summary>
    ''' Überprüft die Historientabelle.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CheckHistory()
        InitHistory(True)
    End Sub

    ''' <summary>
    ''' A history table that is open but read-only is left alone, and IsInitialized stays False. A
    ''' table that is not open raises a WarningException with the table name.
    ''' </summary>
    Private Sub InitHistory(ByVal check As Boolean)
        If MiDataGis.Table(mTblName).Open Then
            If MiDataGis.Table(mTblName).ReadOnly Then
            Else
                SetEditorColNames()
                Init(check)
            End If
        Else
            Dim sMsg As String = CynoDor.Resources.Resources.WRN_0004
            sMsg = String.Format(sMsg, vbCrLf, mTblName)
            Throw New WarningException(sMsg)
        End If
    End Sub

    Private Sub SetEditorColNames()
        ' Rückhaltung weil gmMetaUser noch nicht funktioniert (V)
        If mAppInfo.HistorieBearbeiterSpalten <> "" Then
            Throw New NotImplementedException("HistoyBase: muss auf gmMetaUser umgestellt werden")
        End If
    End Sub

    Private Sub Init(ByVal check As Boolean)
        ' Datum und User erfassen
        If MiDataGis.Table(mTblName).Open Then
            If check Then
                CheckHistoryTable()
            End If

            ' The opening parenthesis is closed only after the optional Name column is added.
            mSqlColumns = String.Format("({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10}",
                                        COL_DATUM,
                                        COL_UHRZEIT,
                                        COL_PRIMAERSCHLUESSEL,
                                        COL_PRIMAERSPALTE,
                                        COL_PRIMAERTABELLE,
                                        COL_FREMDSCHLUESSEL,
                                        COL_FREMDSPALTE,
                                        COL_FREMDTABELLE,
                                        COL_SPALTE,
                                        COL_WERT_ALT,
                                        COL_WERT_NEU)
            If Not mEditors Is Nothing Then
                mSqlColumns &= "," & COL_NAME
            End If
            mSqlColumns &= ")"
            ' Placeholder {0} is the target table and {1} the comma-separated value list, both
            ' filled later with String.Format.
            mSqlInsert = "INSERT INTO {0} " & mSqlColumns & " VALUES ({1})"
            mIsInitialized = True
        End If
    End Sub


    Private Sub CheckHistoryTable()

        If MiDataGis.Table(mTblName).Column("Link").Exists Then
            Dim dir As String = MiDataGis.Table(mTblName).FilePath
            Dim tableDir As DirectoryInfo = New DirectoryInfo(dir)

            MiDataGis.Table($"{mTblName}_46_sic").Close()
            ' Before altering, the table is saved as a native copy named <table>_46_sic.tab in the
            ' folder holding the table file. Any open table of that name is closed first so the
            ' commit can write it.
            MiDataGis.MiDo($"Commit Table {mTblName} As {MiDataGis.HandleQuotes(Path.Combine(tableDir.Parent.FullName, ($"{ mTblName}_46_sic.tab")))} TYPE NATIVE Charset {MiDataGis.HandleQuotes("WindowsLatin1")}", True)
            ' Renames the old columns to the new names, adds the primary-column and foreign-key
            ' columns, widens the key and column fields to 50 characters, and fixes the column
            ' order.
            MiDataGis.MiDo(
                $"Alter Table {mTblName} ( add {COL_PRIMAERSPALTE} Char(50),{COL_FREMDSCHLUESSEL} Char(50),{COL_FREMDSPALTE} Char(50),{COL_FREMDTABELLE} Char(32) rename Änderungsdatum {COL_DATUM},link {COL_PRIMAERSCHLUESSEL},Tabelle {COL_PRIMAERTABELLE}, Bearbeiter {COL_NAME} modify {COL_PRIMAERSCHLUESSEL} Char(50), {COL_SPALTE} Char(50) order {COL_DATUM},{COL_UHRZEIT},{COL_PRIMAERSCHLUESSEL},{COL_PRIMAERSPALTE},{COL_PRIMAERTABELLE},{COL_FREMDSCHLUESSEL},{COL_FREMDSPALTE},{COL_FREMDTABELLE},{COL_SPALTE},{COL_WERT_ALT},{COL_WERT_NEU},{COL_NAME}) Interactive", True)
            ' Runs only after the rename, because the row rewrites use the new column names.
            UpdateMainDialogs()
        End If
    End Sub

    Private Sub UpdateMainDialogs()
        Dim dlgInfos As List(Of GcfDialogInfo) = mCFG.GetDialogInfos(True)
        If Not dlgInfos Is Nothing Then
            ' 1. Temporäre View über gm_History aller HD sollen möglich sein! Gegebenenfalls Schlüsselinhalte ergänzen
            ' bei den Haupttabellen können Schlüsselinhalte fehlen!
            For Each dlgInfo In dlgInfos
                ' Temporäre Tabelle erstellen
                MiDataGis.MiDo(String.Format("SELECT * FROM {0} where {1}=""{2}"" into tmp NOSELECT", mTblName, COL_PRIMAERTABELLE, dlgInfo.Tabelle), True)

                ' Fills PrimaerSpalte with the dialog's key column for the history rows of that
                ' main table, since the older layout did not store it.
                MiDataGis.TableMi(mTblName).RunUpdateCommand(String.Format(SQL_UPDATE_TMP, COL_PRIMAERSPALTE, dlgInfo.Schluesselspalte), True)
                MiDataGis.Table("tmp").Close()

                ' Tochterdialoge, die main sind updaten
                UpdateSubDialogs(dlgInfo)
            Next
        End If
    End Sub

    Private Sub UpdateSubDialogs(ByVal mainDlgInfo As GcfDialogInfo)

        For Each subTable As String In mCFG.LinkBL.GetLinkedTables(mainDlgInfo.Tabelle)
            Dim subDlgInfo As GcfDialogInfo = mCFG.GetDialogInfo(subTable)
            ' Linked tables with their own main dialog keep their rows unchanged. Only tables
            ' without a dialog, or with a subordinate one, are rewritten.
            If subDlgInfo Is Nothing OrElse Not subDlgInfo.HauptDialog Then
                Dim linkInfos() As Contracts.Data.Tables.ILink.LinkInfo = mCFG.LinkBL.GetLinkInfos(mainDlgInfo.Tabelle, subTable)
                If Not linkInfos Is Nothing Then
                    For Each linkInfo As Contracts.Data.Tables.ILink.LinkInfo In linkInfos
                        ' Selecting only rows with an empty FremdTabelle keeps rows already
                        ' rewritten through another link from being changed again.
                        Dim sql As String = String.Format("SELECT * FROM {0} where {1}=""{2}"" and {3}="""" into tmp NOSELECT", mTblName, COL_PRIMAERTABELLE, linkInfo.NachTab, COL_FREMDTABELLE)
                        ' The key is copied into FremdSchluessel before the next step clears
                        ' PrimaerSchluessel. Reversing the order would lose it.
                        sql &= String.Format(" UPDATE tmp SET {0}={1}", COL_FREMDSCHLUESSEL, COL_PRIMAERSCHLUESSEL)
                        '--- PrimärSchlüssel löschen
                        sql &= String.Format(SQL_UPDATE_TMP, COL_PRIMAERSCHLUESSEL, "")
                        '--- FremdSpalte eintragen
                        sql &= String.Format(SQL_UPDATE_TMP, COL_FREMDSPALTE, linkInfo.VonTabKey)
                        '--- PrimärSpalte löschen
                        sql &= String.Format(SQL_UPDATE_TMP, COL_PRIMAERSPALTE, "")
                        '--- FremdTabelle eintragen
                        sql &= String.Format(SQL_UPDATE_TMP, COL_FREMDTABELLE, linkInfo.VonTab)
                        ' The select, the updates and the close go to MiDo as a single batch.
                        sql &= " CLOSE Table tmp"

                        MiDataGis.MiDo(sql, True)
                    Next
                End If
            End If
        Next

        ' A single commit saves all rewrites for this main table.
        MiDataGis.Table(mTblName).Commit()
    End Sub

    ''' <summary>
    ''' True only after Init has built the insert template for an open history table.
    ''' </summary>
    Friend ReadOnly Property IsInitialized() As Boolean
        Get
            Return mIsInitialized
        End Get
    End Property
End Class
