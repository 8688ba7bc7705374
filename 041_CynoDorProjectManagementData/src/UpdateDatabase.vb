Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports CynoDor.Data.SqlServer

''' <summary>
''' Creates and upgrades the management database (SQL Server) from the definitions in Tables,
''' Views and StoredProcedures, through CynoDor.Data's BaseUpgradeDB. The version reached is kept
''' in the GSysVersion row (Version as text, with the update stage in Type).
''' </summary>
Public Class UpdateDatabase

#Region "Fields"

  ''' <summary>
  ''' The schema version that Tables, Views and StoredProcedures describe.
  ''' </summary>
  Public Shared ReadOnly SchemaVersion As New Version(1, 0, 0)

  Private ReadOnly _db As IDatabase
  Private ReadOnly _type As String
  Private _databaseVersion As Version

#End Region

  Public Sub New(connectionInfo As EntityConnectionInfo, Optional type As String = Nothing)
    Me.New(New SqlDatabase(If(connectionInfo.IntegratedSecurity,
                              New SqlSettings(connectionInfo.DataSource, connectionInfo.InitialCatalog),
                              New SqlSettings(connectionInfo.DataSource, connectionInfo.InitialCatalog, connectionInfo.UserID, connectionInfo.Password))), type)
  End Sub

  Public Sub New(db As IDatabase, Optional type As String = Nothing)
    _db = db
    _type = type
  End Sub

#Region "Properties"

  Public ReadOnly Property CodeVersion As Version
    Get
      Return SchemaVersion
    End Get
  End Property

  ''' <summary>
  ''' The version in the GSysVersion row; 0.0.0 while the table or its row is missing.
  ''' </summary>
  Public ReadOnly Property DatabaseVersion As Version
    Get
      If _databaseVersion Is Nothing Then
        _databaseVersion = New Version(0, 0, 0)
        If _db.TableExists(Tables.GSysVersion.TableName) Then
          Dim dt = _db.GetDataTable(Tables.GSysVersion.TableName)
          If dt.Rows.Count > 0 AndAlso Not dt.Rows(0).IsNull(Tables.GSysVersion.ColVersion) Then
            _databaseVersion = New Version(dt.Rows(0)(Tables.GSysVersion.ColVersion).ToString)
          End If
        End If
      End If
      Return _databaseVersion
    End Get
  End Property

  ''' <summary>
  ''' A database of this or a newer version needs no upgrade.
  ''' </summary>
  Public ReadOnly Property IsUpToDate As Boolean
    Get
      Return DatabaseVersion >= CodeVersion
    End Get
  End Property

  Public Function AreVersionsDifferent() As Boolean
    Return DatabaseVersion <> CodeVersion
  End Function

  ''' <summary>
  ''' Actions that run after Check, each with the status text shown meanwhile (keyed by name).
  ''' </summary>
  Public ReadOnly Property PostUpdates As New Dictionary(Of String, PostAction)

#End Region

#Region "Methods"

  ''' <summary>
  ''' Brings the schema up to CodeVersion in one transaction and then writes the version.
  ''' </summary>
  Public Sub Check()
    Dim upgrade As New SchemaUpgrade(_db)
    upgrade.Run()
    SetVersion()
    _databaseVersion = Nothing
  End Sub

  Private Sub SetVersion()
    Dim dt = _db.GetDataTable(Tables.GSysVersion.TableName)
    Dim row As DataRow
    If dt.Rows.Count = 0 Then
      row = dt.NewRow()
      row(Tables.GSysVersion.ColGSysVersionId) = Guid.NewGuid
      dt.Rows.Add(row)
    Else
      row = dt.Rows(0)
    End If
    row(Tables.GSysVersion.ColVersion) = CodeVersion.ToString
    row(Tables.GSysVersion.ColType) = If(String.IsNullOrEmpty(_type), CObj(DBNull.Value), _type)
    _db.UpdateDataTable(dt)
  End Sub

  ''' <summary>
  ''' Every table of the management database, in the order they are created.
  ''' </summary>
  Public Shared Function GetTableInfos() As List(Of TableInfo)
    Return New List(Of TableInfo) From {
      Tables.GSysVersion.GetTabInfo(), Tables.CynoDorMetaData.GetTabInfo(), Tables.CynoDorApplication.GetTabInfo(),
      Tables.User.GetTabInfo(), Tables.UserGroup.GetTabInfo(), Tables.UserUserGroup.GetTabInfo(), Tables.UserMetaData.GetTabInfo(),
      Tables.UserAppData.GetTabInfo(), Tables.UserInterface.GetTabInfo(), Tables.UserAddressDataConfig.GetTabInfo(),
      Tables.FilePath.GetTabInfo(), Tables.DatabasePath.GetTabInfo(), Tables.CloudPath.GetTabInfo(),
      Tables.GroupFolder.GetTabInfo(), Tables.GroupFolderMetaData.GetTabInfo(), Tables.Group.GetTabInfo(), Tables.GroupMetaData.GetTabInfo(),
      Tables.GroupUser.GetTabInfo(), Tables.GroupUserGroup.GetTabInfo(), Tables.GroupCollection.GetTabInfo(), Tables.GroupCollectionGroup.GetTabInfo(),
      Tables.Table.GetTabInfo(), Tables.TableMetaData.GetTabInfo(), Tables.TableStyle.GetTabInfo(), Tables.ColumnInfo.GetTabInfo(), Tables.ColumnMetaData.GetTabInfo(),
      Tables.TableRelation.GetTabInfo(), Tables.TableRelationLink.GetTabInfo(), Tables.StaticLabel.GetTabInfo(),
      Tables.Macro.GetTabInfo(), Tables.GroupMacro.GetTabInfo(), Tables.MacroUser.GetTabInfo(), Tables.MacroUserGroup.GetTabInfo(),
      Tables.License.GetTabInfo(), Tables.LicenseLog.GetTabInfo(), Tables.MetaDataConfig.GetTabInfo(),
      Tables.InternetCityProjekt.GetTabInfo(), Tables.InternetCityProjektMetaData.GetTabInfo(), Tables.InternetCityProjektGroupMetaData.GetTabInfo(),
      Tables.InternetCityProjektUser.GetTabInfo(), Tables.InternetCityProjektUserGroup.GetTabInfo(),
      Tables.RecycleBinTable.GetTabInfo(), Tables.Synchronisation.GetTabInfo(), Tables.AccessLogging.GetTabInfo(), Tables.Debug.GetTabInfo(),
      Tables.CfgMass.GetTabInfo(), Tables.CfgOverview.GetTabInfo(), Tables.CfgView.GetTabInfo()}
  End Function

  Public Shared Function GetViewInfos() As List(Of ViewInfo)
    Return New List(Of ViewInfo) From {
      Views.ViewGroupUser.GetInfo(), Views.ViewGroupUserGroup.GetInfo(), Views.ViewLicense.GetInfo(),
      Views.ViewTableRelation.GetInfo(), Views.ViewUserAppData.GetInfo()}
  End Function

  Public Shared Function GetStoredProcedureInfos() As List(Of CynoDor.Data.DataTools.StoredProcedureInfo)
    Return New List(Of CynoDor.Data.DataTools.StoredProcedureInfo) From {
      StoredProcedures.GetGroup.GetStoredProcedureInfo(), StoredProcedures.GetGroupMacro.GetStoredProcedureInfo(),
      StoredProcedures.GetGroupUser.GetStoredProcedureInfo(), StoredProcedures.GetGroupUserGroup.GetStoredProcedureInfo(),
      StoredProcedures.GetGroupUserGroup2.GetStoredProcedureInfo(), StoredProcedures.GetGroupsMacros.GetStoredProcedureInfo(),
      StoredProcedures.GetGroupsMacrosWithTableRelations.GetStoredProcedureInfo(), StoredProcedures.GetInverseGroupCollectionUsers.GetStoredProcedureInfo(),
      StoredProcedures.GetInverseGroupUserGroups.GetStoredProcedureInfo(), StoredProcedures.GetInverseGroupUsers.GetStoredProcedureInfo(),
      StoredProcedures.GetInverseGroupsFromUser.GetStoredProcedureInfo(), StoredProcedures.GetInverseGroupsFromUserGroup.GetStoredProcedureInfo(),
      StoredProcedures.GetInverseMacroUserGroups.GetStoredProcedureInfo(), StoredProcedures.GetInverseMacroUsers.GetStoredProcedureInfo(),
      StoredProcedures.GetTableRelation.GetStoredProcedureInfo(), StoredProcedures.GetTableRelationsOfGroups.GetStoredProcedureInfo(),
      StoredProcedures.GetTablesOfGroups.GetStoredProcedureInfo(), StoredProcedures.GetUserAccessRights.GetStoredProcedureInfo(),
      StoredProcedures.GetUserMacros.GetStoredProcedureInfo(), StoredProcedures.GetUserMacrosWithTableRelations.GetStoredProcedureInfo(),
      StoredProcedures.GetUserMultiEditorMacros.GetStoredProcedureInfo()}
  End Function

#End Region

  ''' <summary>
  ''' BaseUpgradeDB's table, view and procedure checks over the management definitions. Its own
  ''' version bookkeeping (a Double Version keyed by Type) does not fit the management
  ''' GSysVersion, so CodeVersion equals the stored version of a CodeType no row carries and the
  ''' base constructor upgrades nothing; Run does the upgrade.
  ''' </summary>
  Private Class SchemaUpgrade
    Inherits CynoDor.Data.BaseUpgradeDB

    Public Sub New(db As IDatabase)
      MyBase.New(db, False, True, True)
    End Sub

    Public Overrides ReadOnly Property CodeVersion As Double
      Get
        Return 0
      End Get
    End Property

    Public Overrides ReadOnly Property CodeType As String
      Get
        Return "ManagementSchema"
      End Get
    End Property

    Public Sub Run()
      ConfigDB.BeginTransaction()
      Try
        CheckConfigTables()
        CheckConfigViews()
        CheckStoredProcedures()
        ConfigDB.CommitTransaction()
      Catch
        ConfigDB.RollbackTransaction()
        Throw
      End Try
    End Sub

    Public Overrides Sub CheckConfigTables()
      For Each tabInfo In GetTableInfos()
        CheckTable(tabInfo, True)
      Next
    End Sub

    Public Overrides Sub CheckConfigViews()
      For Each viewInfo In GetViewInfos()
        CheckView(viewInfo)
      Next
    End Sub

    Public Overrides Sub CheckStoredProcedures()
      For Each procInfo In GetStoredProcedureInfos()
        CheckStoredProcedure(procInfo)
      Next
    End Sub

    Public Overrides Sub CheckConfigFormat()
    End Sub
  End Class

End Class
