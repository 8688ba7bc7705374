' Prepares the configured history table for writing: checks that it is open and writable, reads
' editor values from the address table, and builds the INSERT template whose values HistoryBL
' fills in. CheckHistory additionally converts a history table in the older layout, recognised by
' its Link column, after saving a copy next to it. It then fills the new primary and foreign
' fields of existing rows from the dialog and link configuration. InitHistory or CheckHistory has
' to run before any history row can be written.
Imports CynoDor.Resources.Resources
Imports CynoDor.Shared.Error
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Extensions

Namespace Developer

Friend Class HistoryBaseBL
    Friend Const COL_DATUM As String = "Datum"
    Friend Const COL_UHRZEIT As String = "Uhrzeit"

    Friend Const COL_PRIMAERSCHLUESSEL As String = "PrimaerSchluessel"
    Friend Const COL_PRIMAERSPALTE As String = "PrimaerSpalte"
    Friend Const COL_PRIMAERTABELLE As String = "PrimaerTabelle"
    Friend Const COL_FREMDSCHLUESSEL As String = "FremdSchluessel"
    Friend Const COL_FREMDSPALTE As String = "FremdSpalte"
    Friend Const COL_FREMDTABELLE As String = "FremdTabelle"
    Friend Const COL_SPALTE As String = "Spalte"
    Friend Const COL_WERT_ALT As String = "Wert_Alt"
    Friend Const COL_WERT_NEU As String = "Wert_Neu"
    Friend Const COL_NAME As String = "Name"

    ''' <summary>
    ''' Template for one UPDATE of the tmp selection; {0} is the column and {1} a value, always
    ''' written in double quotes.
    ''' </summary>
    Friend Const SQL_UPDATE_TMP As String = " UPDATE tmp SET {0}=""{1}"""

    Friend mTblName As String
    Friend mCFG As Gcf
    Friend ReadOnly MiDataGis As Gis.MapInfo.Data
    Friend mAppInfo As GcfApplicationInfo

    Friend Structure EditorStruct
        Public ColName As String
        Public Value As String
    End Structure

    ''' <summary>
    ''' Editor columns of the address table with their values from its first row; Nothing when none
    ''' are configured, in which case the Name column is left out of the INSERT.
    ''' </summary>
    Friend mEditors() As EditorStruct
    Friend mSqlColumns As String
    ''' <summary>
    ''' INSERT template with {0} for the table and {1} for the value list; set only by Init.
    ''' </summary>
    Friend mSqlInsert As String
    Private mIsInitialized As Boolean

    Friend Sub New(gis As Contracts.Gis.IGisData, cfg As Gcf)
        mAppInfo = cfg.GetApplicationInfo
        mTblName = mAppInfo.HistorieTabelle
        mCFG = cfg

        MiDataGis = gis.ToMIDataGis
    End Sub


    Friend Sub InitHistory()
        InitHistory(False)
    End Sub

    Friend Sub CheckHistory()
        InitHistory(True)
    End Sub

    ''' <summary>
    ''' An open read-only table makes this return without building the template, so IsInitialized
    ''' stays False. A table that is not open raises a WarningException naming it.
    ''' </summary>
    Private Sub InitHistory(check As Boolean)
        If MiDataGis.Table(mTblName).Open Then
            If MiDataGis.Table(mTblName).ReadOnly Then
                Return
            End If

            SetEditorColNames()
            Init(check)
        Else
            Dim msg As String = WRN_0004
            msg = String.Format(msg, vbNewLine, mTblName)
            Throw New WarningException(msg)
        End If
    End Sub

    ''' <summary>
    ''' Splits the configured names at semicolons and skips empty parts, e.g. "Name;;Ort" gives two
    ''' editors. Each name must be a column of cfg_Adresse, or a WarningException stops
    ''' initialisation. If cfg_Adresse is not open, no editors are set.
    ''' </summary>
    Private Sub SetEditorColNames()
        If mAppInfo.HistorieBearbeiterSpalten <> "" Then
            If MiDataGis.Table("cfg_Adresse").Open Then
                Dim colNames() As String
                colNames = mAppInfo.HistorieBearbeiterSpalten.Split(";"c)

                For Each colName As String In colNames
                    If colName <> "" Then
                        If MiDataGis.Table("cfg_Adresse").Column(colName).Exists Then
                            If mEditors IsNot Nothing Then
                                ' Each configured column adds one slot at the end of the array.
                                ReDim Preserve mEditors(mEditors.Length)
                            Else
                                ReDim mEditors(0)
                            End If

                            mEditors(mEditors.Length - 1).ColName = colName
                            mEditors(mEditors.Length - 1).Value = MiDataGis.Table("cfg_Adresse").GetRawValue(colName, 0)
                        Else
                            Throw New WarningException($"Die Spalte {colName} ist in der Tabelle Adressen nicht vorhanden.")
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' initialisiert die Historie und gibt die Spalten für einen Insert aus
    ''' </summary>
    Private Sub Init(check As Boolean)
        If MiDataGis.Table(mTblName).Open Then
            If check Then
                CheckHistoryTable()
            End If

            ' This column order must match the value order in InsertIntoHistorie. The parenthesis
            ' is left open so the Name column can still be appended.
            mSqlColumns = "({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10}"
            mSqlColumns = String.Format(mSqlColumns, COL_DATUM, COL_UHRZEIT, COL_PRIMAERSCHLUESSEL, COL_PRIMAERSPALTE, COL_PRIMAERTABELLE, COL_FREMDSCHLUESSEL,
                                        COL_FREMDSPALTE, COL_FREMDTABELLE, COL_SPALTE, COL_WERT_ALT, COL_WERT_NEU)

            If mEditors IsNot Nothing Then
                mSqlColumns += "," + COL_NAME
            End If

            mSqlColumns += ")"
            mSqlInsert = "INSERT INTO {0} " + mSqlColumns + " VALUES ({1})"
            mIsInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' A Link column marks the older layout. Any open selection with the _46_sic name is closed,
    ''' and the table is saved as a copy with that suffix in the parent directory of its file path.
    ''' The table is then altered to add the new fields, rename the old ones and reorder all
    ''' columns. Because Link is renamed, the conversion runs only once.
    ''' </summary>
    Private Sub CheckHistoryTable()
        Dim selName As String

        If MiDataGis.Table(mTblName).Column("Link").Exists Then
            Dim path As String
            Dim sqlCmd As String
            path = MiDataGis.Table(mTblName).FilePath
            Dim di As New IO.DirectoryInfo(path)
            selName = mTblName + "_46_sic"
            MiDataGis.Table(selName).Close()
            sqlCmd = $"Commit Table {mTblName} As {MiDataGis.HandleQuotes(IO.Path.Combine(di.Parent.FullName, mTblName + "_46_sic.tab"))} TYPE NATIVE Charset {MiDataGis.HandleQuotes("WindowsLatin1")}"
            MiDataGis.Mido(sqlCmd, True)
            sqlCmd = $"Alter Table {mTblName} ( add {COL_PRIMAERSPALTE} Char(50),{COL_FREMDSCHLUESSEL} Char(50),{COL_FREMDSPALTE} Char(50),{COL_FREMDTABELLE} Char(32) " +
                     $"rename Änderungsdatum {COL_DATUM},link {COL_PRIMAERSCHLUESSEL},Tabelle {COL_PRIMAERTABELLE}, Bearbeiter {COL_NAME} modify {COL_PRIMAERSCHLUESSEL} Char(50), " +
                     $"{COL_SPALTE} Char(50) " +
                     $"order {COL_DATUM},{COL_UHRZEIT},{COL_PRIMAERSCHLUESSEL},{COL_PRIMAERSPALTE},{COL_PRIMAERTABELLE},{COL_FREMDSCHLUESSEL},{COL_FREMDSPALTE},{COL_FREMDTABELLE}," +
                     $"{COL_SPALTE},{COL_WERT_ALT},{COL_WERT_NEU},{COL_NAME}) Interactive"
            MiDataGis.Mido(sqlCmd, True)

            UpdateMainDialogs()
        End If

    End Sub

    ''' <summary>
    ''' For each main dialog, sets PrimaerSpalte of its history rows to the dialog's key column,
    ''' then converts the rows of its linked sub tables.
    ''' </summary>
    Private Sub UpdateMainDialogs()
        Dim dlgInfo() As GcfDialogInfo
        Dim sqlCmd As String
        dlgInfo = mCFG.GetDialogInfos(True)

        If dlgInfo IsNot Nothing Then
            For Each d As GcfDialogInfo In dlgInfo
                sqlCmd = "SELECT * FROM {0} where {1}=""{2}"" into tmp NOSELECT"
                sqlCmd = String.Format(sqlCmd, mTblName, COL_PRIMAERTABELLE, d.Tabelle)
                MiDataGis.Mido(sqlCmd, True)
                sqlCmd = String.Format(SQL_UPDATE_TMP, COL_PRIMAERSPALTE, d.Schluesselspalte)
                MiDataGis.TableMi(mTblName).RunUpdateCommand(sqlCmd, True)
                MiDataGis.Table("tmp").Close()
                UpdateSubDialogs(d)
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each non-main linked table, rows with an empty FremdTabelle move their key to the
    ''' foreign fields. The key is copied to FremdSchluessel before PrimaerSchluessel is cleared, so
    ''' that order must stay. Filtering on an empty FremdTabelle makes later links skip rows an
    ''' earlier link already converted.
    ''' </summary>
    Private Sub UpdateSubDialogs(mainDlgInfo As GcfDialogInfo)
        Dim sqlCmd As String
        Dim subDlgInfo As GcfDialogInfo

        For Each tmp As String In mCFG.LinkBL.GetLinkedTables(mainDlgInfo.Tabelle)
            subDlgInfo = mCFG.GetDialogInfo(tmp)

            If subDlgInfo Is Nothing OrElse Not subDlgInfo.HauptDialog Then
                Dim linkInfo() As ILink.LinkInfo
                linkInfo = mCFG.LinkBL.GetLinkInfos(mainDlgInfo.Tabelle, tmp)

                If linkInfo IsNot Nothing Then
                    For Each l As ILink.LinkInfo In linkInfo
                        sqlCmd = $"SELECT * FROM {mTblName} where {COL_PRIMAERTABELLE}=""{l.NachTab}"" and {COL_FREMDTABELLE}="""" into tmp NOSELECT"
                        sqlCmd += $" UPDATE tmp SET {COL_FREMDSCHLUESSEL}={COL_PRIMAERSCHLUESSEL}"
                        sqlCmd += String.Format(SQL_UPDATE_TMP, COL_PRIMAERSCHLUESSEL, "")
                        sqlCmd += String.Format(SQL_UPDATE_TMP, COL_FREMDSPALTE, l.VonTabKey)
                        sqlCmd += String.Format(SQL_UPDATE_TMP, COL_PRIMAERSPALTE, "")
                        sqlCmd += String.Format(SQL_UPDATE_TMP, COL_FREMDTABELLE, l.VonTab)
                        sqlCmd += " CLOSE Table tmp"
                        MiDataGis.Mido(sqlCmd, True)
                    Next
                End If
            End If
        Next

        ' One commit per main dialog covers all the sub-table updates made above.
        MiDataGis.Table(mTblName).Commit()
    End Sub

    ''' <summary>
    ''' True once Init has built the INSERT template.
    ''' </summary>
    Friend ReadOnly Property IsInitialized As Boolean
        Get
            Return mIsInitialized
        End Get
    End Property
End Class

End Namespace
