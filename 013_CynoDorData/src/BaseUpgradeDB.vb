''' <summary>
''' Checks a configuration database against the schema the code expects and upgrades it inside a
''' transaction when the stored version differs from CodeVersion. The constructor snapshots the
''' existing tables, optionally runs the subclass's format check, then compares CodeVersion with
''' Version, which is read lazily from the system version table. On a mismatch it either throws
''' (noUpgrade) or opens a transaction, checks the version table, calls the subclass's table, view
''' and stored procedure checks, commits and stores the new version. If anything fails before the
''' commit, the Finally block rolls the transaction back. CheckTable chooses between creating and
''' altering a table using the snapshot, not a live query.
''' </summary>
Public MustInherit Class BaseUpgradeDB

#Region "Fields"

  ''' <summary>
  ''' Filled once in the constructor and never refreshed, so tables created during the upgrade do
  ''' not appear in it.
  ''' </summary>
  Private ReadOnly _tableList As IEnumerable(Of Contracts.Data.ITable)

  Public Const ColMapinfoid As String = "MAPINFO_ID"

#End Region

#Region "'Abstract' Properties"

  Public MustOverride ReadOnly Property CodeVersion As Double
  Public MustOverride ReadOnly Property CodeType As String

#End Region

#Region "Properties"

  Private ReadOnly _configDB As Contracts.Data.IDatabase
  Public ReadOnly Property ConfigDB As Contracts.Data.IDatabase
    Get
      Return _configDB
    End Get
  End Property

  Private _version As Double
  Public Property Version As Double
    Get
      ' With no tables the version is always 0. Otherwise a cached value of 0 or less is read
      ' again from the database, so only a positive value stays cached.
      If _tableList.Count = 0 Then
        _version = 0
      ElseIf _version <= 0 Then
        _version = CynoDor.Data.Tables.GSysVersion.GetVersion(_configDB, CodeType)
      End If
      Return _version
    End Get
    Set(value As Double)
      ' The database is written before the cache, so if SetVersion throws, the cached value keeps
      ' the old version.
      CynoDor.Data.Tables.GSysVersion.SetVersion(value, CodeType, _configDB)
      _version = value
    End Set
  End Property

  Private ReadOnly _isUpToDate As Boolean
  Public ReadOnly Property IsUpToDate As Boolean
    Get
      Return _isUpToDate
    End Get
  End Property

#End Region

#Region "Add and Alter Colums, Indizes, Tables, etc."

  Sub New(ByVal db As Contracts.Data.IDatabase, ByVal checkFormat As Boolean, ByVal noUpgrade As Boolean, ByVal ignoreNullable As Boolean)
    Dim transactionRunning As Boolean = False

    Try
      _configDB = db
      _tableList = _configDB.GetTables("")

      'Keine Tabellen, checke gar nichts.
      If _tableList.Count = 0 Then
        ' An empty database skips the format check. Version then returns 0, so any nonzero
        ' CodeVersion leads to either an upgrade or the exception.
        checkFormat = False
      End If

      'Formatprüfungen für die spezifischen Tabellen vornehmen.
      If checkFormat Then
        CheckConfigFormat()
      End If

      'Versionsprüfung
      If CodeVersion <> Version Then
        If noUpgrade Then
          ' Decimal commas are shown as dots, so a version of 2,5 appears as 2.5.
          Throw New DataException(db.DbSet.Database & ": " & String.Format("Die Konfigurationsdatenbank hat nicht das aktuelle Format (IST: {0}, SOLL: {1})! Wenden Sie sich an Ihren Administrator.", Version.ToString.Replace(",", "."), CodeVersion.ToString.Replace(",", ".")))
        Else
          _configDB.BeginTransaction()
          transactionRunning = True

          'Neuste Systemversion eintragen
          Dim sysVersionTable As DataTools.TableInfo = Tables.GsysVersion.GetTableInfo()
          CheckTable(sysVersionTable, ignoreNullable)

          'Formatprüfungen für die spezifischen Tabellen vornehmen.
          CheckConfigTables()
          CheckConfigViews()
          CheckStoredProcedures()

          _configDB.CommitTransaction()
          transactionRunning = False

          ' This runs after the commit, outside the transaction. If it fails, the schema changes
          ' remain but the old version is kept, so the next run repeats the upgrade.
          Version = CodeVersion
        End If
      End If

      ' This is reached only when no exception was thrown.
      _isUpToDate = True

    Finally
      If Not _configDB Is Nothing Then
        ' The flag is true only between BeginTransaction and CommitTransaction, so a rollback
        ' happens only when an exception left the transaction open. The exception still
        ' propagates.
        If transactionRunning Then
          _configDB.RollbackTransaction()
        End If
      End If
    End Try

  End Sub

  Public Sub CheckTable(ByRef sollTabInfo As DataTools.TableInfo, ByVal ignoreNullable As Boolean)
    ' This uses the construction-time snapshot instead of asking the live database.
    If Not TableExistsBeforeTransaction(sollTabInfo.TableName) Then
      _configDB.CreateTable(sollTabInfo)
    Else
      Dim istTabInfo As Contracts.Data.ITableInfo = _configDB.GetTableInfo(sollTabInfo.TableName)

      'Spalten anpassen.
      For Each sollColInfo As Contracts.Data.IColumnInfo In sollTabInfo.ColumnInfos
        If istTabInfo.ContainsColumn(sollColInfo.ColumnName) Then
          ' A column that differs from the target, with nullability optionally ignored, is
          ' altered. A missing column is added, and columns not in the target are left untouched.
          If Not istTabInfo.GetColumnInfo(sollColInfo.ColumnName).Equals(sollColInfo, ignoreNullable) Then
            _configDB.AlterColumn(sollTabInfo.TableName, sollColInfo)
          End If
        Else
          _configDB.AddColumn(sollTabInfo.TableName, sollColInfo)
        End If
      Next
    End If

    'Indizes
    If Not _configDB.IndexExists(sollTabInfo.PrimaryKey) Then
      _configDB.CreateIndex(sollTabInfo.PrimaryKey)
    End If

    For Each sollIdxInfo As Contracts.Data.IIndexInfo In sollTabInfo.IndexInfos
      _configDB.CreateIndex(sollIdxInfo)
    Next

    'Relationships
    For Each sollRelInfo As Contracts.Data.IRelationShipInfo In sollTabInfo.RelationShipInfos
      _configDB.CreateRelationShip(sollRelInfo)
    Next

    'Trigger
    For Each sollTrigInfo As Contracts.Data.ITriggerInfo In sollTabInfo.TriggerInfos
      _configDB.CreateTrigger(sollTrigInfo)
    Next
  End Sub

  Public Sub CheckView(ByVal viewInfo As DataTools.ViewInfo)
    _configDB.CreateView(viewInfo)
  End Sub

  Public Sub CheckStoredProcedure(ByVal procInfo As DataTools.StoredProcedureInfo)
    _configDB.CreateStoredProcedure(procInfo)
  End Sub

#End Region

#Region "Abstract Methods"

  Public MustOverride Sub CheckConfigTables()
  Public MustOverride Sub CheckConfigViews()
  Public MustOverride Sub CheckStoredProcedures()
  Public MustOverride Sub CheckConfigFormat()

#End Region

#Region "Private Functions"

  ''' <summary>
  ''' Überprüft, ob eine Tabelle existiert. Betrachtet nur die Tabellen, die bereits ALLE existiert haben, als die Liste aufgebaut wurde.
  ''' Dies wird gebraucht, wenn die Struktur einer Datenbank aktualisiert wird.
  ''' </summary>
  ''' <param name="tableName"></param>
  ''' <returns></returns>
  ''' <remarks>
  ''' Dies macht folgende Laufzeitfehler unmöglich (beim Upgrade einer Datenbank):
  ''' Verbindungsaufbau (SQL-Server): Die Datenbank kann nicht geöffnet werden. Ausnahme von HRESULT: 0x80004005 (Ausnahme von HRESULT: 0x80004005 (E_FAIL))
  ''' </remarks>
  Public Function TableExistsBeforeTransaction(ByVal tableName As String) As Boolean
    ' Names are matched case-insensitively under the current culture.
    Return _tableList.Any(Function(tbl) tbl.Name.Equals(tableName, StringComparison.CurrentCultureIgnoreCase))
  End Function

#End Region

End Class
