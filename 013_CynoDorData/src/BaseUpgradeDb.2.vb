' Runs an automatic schema upgrade of a configuration database when the object is constructed,
' comparing the version stored through GSysVersion with the version the derived class declares in
' CodeVersion. Derived classes supply the table, view and stored-procedure checks, and these call
' back into CheckTable, CheckView and CheckStoredProcedure. All upgrade steps run in one
' transaction, which is rolled back if any step throws. The table list is read once, before that
' transaction, and every later existence check uses that list.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.Tables
Public MustInherit Class BaseUpgradeDb
    ''' <summary>
    ''' Snapshot of the existing tables, taken before any transaction starts; tables created during
    ''' the upgrade never appear in it.
    ''' </summary>
    Private ReadOnly _tableList As IEnumerable(Of ITable)

    ''' <summary>
    ''' Datenbankverbindung zur Konfigurationsdatenbank
    ''' </summary>
    Private _ConfigDb As IDatabase

    ''' <summary>
    '''     Aktuell installierte Datenbankversion
    ''' </summary>
    Private _version As Double

    Private _IsUpToDate As Boolean

    Public ReadOnly Property ConfigDb() As IDatabase
        Get
            Return _ConfigDb
        End Get
    End Property

    Public Property Version() As Double
        Get
            ' An empty database always reports version 0; otherwise the stored version is read
            ' lazily and cached, and a stored value of 0 or less is read again on each access.
            If _tableList.Count = 0 Then
                _version = 0
            ElseIf _version <= 0 Then
                _version = GSysVersion.GetVersion(ConfigDb, CodeType)
            End If

            Return _version
        End Get

        Set
            ' Writes to the database first, so the cached value changes only if the write does not
            ' throw.
            GSysVersion.SetVersion(Value, CodeType, ConfigDb)
            _version = Value
        End Set
    End Property

    Public ReadOnly Property IsUpToDate As Boolean
        Get
            Return _IsUpToDate
        End Get
    End Property

    Public MustOverride ReadOnly Property CodeVersion As Double

    Public MustOverride ReadOnly Property CodeType As String

    ''' <summary>
    '''     DB-Systemtabellen und evtl. Formatveränderungen prüfen
    ''' </summary>
    Public MustOverride Sub CheckConfigFormat()

    Public MustOverride Sub CheckConfigTables()

    Public MustOverride Sub CheckConfigViews()

    Public MustOverride Sub CheckStoredProcedures()

    Public Sub New(db As IDatabase, checkFormat As Boolean, noUpgrade As Boolean, ignoreNullable As Boolean)
        Dim inTrans = False
        Try
            _ConfigDb = db
            _tableList = ConfigDb.GetTables("")
            ' With no tables there is nothing to convert; Version is then 0, so any nonzero
            ' CodeVersion leads to a full build below.
            If _tableList.Count = 0 Then
                checkFormat = False
            End If

            If checkFormat Then
                CheckConfigFormat()
            End If

            ' Example: stored version 2.0 and CodeVersion 2.1 start the upgrade, unless noUpgrade
            ' is set, in which case it throws instead.
            If CodeVersion <> Version Then
                If noUpgrade Then
                    ' Replace shows the versions with a dot even under cultures that use a decimal
                    ' comma.
                    Throw New DataException(
                        $"{db.DbSet.Database}: Die Konfigurationsdatenbank hat nicht das aktuelle Format (IST: {Version.ToString().Replace(",", ".")}, SOLL: {CodeVersion.ToString().Replace(",", ".")})! Wenden Sie sich an Ihren Administrator.")
                End If

                ConfigDb.BeginTransaction()
                ' The flag lets Finally roll back whenever a step between BeginTransaction and
                ' CommitTransaction throws.
                inTrans = True
                'Tabelle GSysVersion vorher aufbauen, da sonst TableExistsBeforeTransaction und damit CreateTable nicht funktioniert
                CheckTable(GSysVersion.GetTableInfo(), ignoreNullable)
                CheckConfigTables()
                CheckConfigViews()
                CheckStoredProcedures()
                ' Set inside the transaction, so the new version is stored together with the
                ' schema changes.
                Version = CodeVersion
                ConfigDb.CommitTransaction()
                inTrans = False
            End If

            ' Reached only when no exception occurred, so IsUpToDate stays False after any
            ' failure.
            _IsUpToDate = True
        Finally
            If ConfigDb IsNot Nothing Then
                If inTrans Then
                    ConfigDb.RollbackTransaction()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Columns are only added or altered, never dropped.
    ''' </summary>
    Public Sub CheckTable(sollTabInfo As ITableInfo, ignoreNullable As Boolean)
        If Not TableExistsBeforeTransaction(sollTabInfo.TableName) Then
            ConfigDb.CreateTable(sollTabInfo)
        Else
            Dim istTabInfo = ConfigDb.GetTableInfo(sollTabInfo.TableName, "")
            For Each spCol In sollTabInfo.ColumnInfos
                If istTabInfo.ContainsColumn(spCol.ColumnName) Then
                    If istTabInfo.GetColumnInfo(spCol.ColumnName).Equals(spCol, ignoreNullable) = False Then
                        ConfigDb.AlterColumn(sollTabInfo.TableName, spCol, "")
                    End If
                Else
                    ConfigDb.AddColumn(sollTabInfo.TableName, spCol, "")
                End If
            Next
        End If

        ' Only the primary key is checked for existence; indexes, relations and triggers are
        ' passed to the database on every call.
        If Not ConfigDb.IndexExists(sollTabInfo.PrimaryKey) Then
            ConfigDb.CreateIndex(sollTabInfo.PrimaryKey)
        End If

        For Each idxInfo In sollTabInfo.IndexInfos
            ConfigDb.CreateIndex(idxInfo)
        Next

        For Each relInfo In sollTabInfo.RelationShipInfos
            ConfigDb.CreateRelationShip(relInfo)
        Next

        For Each triggerInfo In sollTabInfo.TriggerInfos
            ConfigDb.CreateTrigger(triggerInfo)
        Next
    End Sub

    Public Sub CheckView(viewInfo As IViewInfo)
        ConfigDb.CreateView(viewInfo)
    End Sub

    Public Sub CheckStoredProcedure(procInfo As IStoredProcedureInfo)
        ConfigDb.CreateStoredProcedure(procInfo)
    End Sub

    Public Function TableExistsBeforeTransaction(tableName As String) As Boolean
        ' Compares names case-insensitively under the current culture.
        Return _tableList.Any(Function(tbl) tbl.Name.Equals(tableName, StringComparison.CurrentCultureIgnoreCase))
    End Function
End Class
