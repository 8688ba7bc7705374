Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Core.Objects
Imports CynoDor.Project.ManagementData

''' <summary>
''' 041 CynoDor.Project.ManagementData: the EF model (metadata, SQL of every entity set and function import, composed
''' for SQL Server without a server), database paths, MapInfo .TAB files, column comparers, config links, schema infos.
''' </summary>
Public Class Part041_ManagementDataTests

  Private Shared Function NewStore() As CynoDor_ProjektManagementDataStore
    Dim info As New EntityConnectionInfo("127.0.0.1", "CynoDor")
    Return New CynoDor_ProjektManagementDataStore(info.EntityConnectionString)
  End Function

  ''' <summary>Each entity set of a family: its query with every navigation property included composes to SQL.</summary>
  <Theory>
  <InlineData("Group,GroupMacro,GroupMetaData,GroupUser,GroupUserGroup,GroupCollection,GroupCollectionGroup,GroupFolder,GroupFolderMetaData,StaticLabel")>
  <InlineData("User,UserAppData,UserGroup,UserUserGroup,UserMetaData,UserInterface,UserAddressDataConfig,CynoDorApplication")>
  <InlineData("Table,TableMetaData,TableRelation,TableRelationLink,TableStyle,ColumnInfo,ColumnMetaData,RecycleBinTable")>
  <InlineData("Macro,MacroUser,MacroUserGroup,License,LicenseLog")>
  <InlineData("InternetCityProjekt,InternetCityProjektMetaData,InternetCityProjektGroupMetaData,InternetCityProjektUser,InternetCityProjektUserGroup")>
  <InlineData("DatabasePath,FilePath,CloudPath,CynoDorMetaData,MetaDataConfig,GSysVersion,Debug,AccessLogging,Synchronisation")>
  <InlineData("View_Group_User,View_Group_UserGroup,View_License,View_TableRelation,View_UserAppData")>
  Public Sub EntitySets_ComposeSql(sets As String)
    Using store = NewStore()
      Dim container = store.MetadataWorkspace.GetEntityContainer(store.DefaultContainerName, DataSpace.CSpace)
      For Each setName In sets.Split(","c)
        Dim query = CallByName(store, setName, CallType.Get)
        For Each nav In container.GetEntitySetByName(setName, False).ElementType.NavigationProperties
          query = query.Include(nav.Name)
        Next
        Dim sql = CType(query, ObjectQuery).ToTraceString()
        Assert.Matches($"FROM\s+\[dbo\]\.\[{setName}\] AS", sql)
      Next
    End Using
  End Sub

  <Fact>
  Public Sub EntitySets_AllFifty_Covered()
    Using store = NewStore()
      Dim container = store.MetadataWorkspace.GetEntityContainer(store.DefaultContainerName, DataSpace.CSpace)
      Assert.Equal(50, container.EntitySets.Count)
      Assert.Equal(48, container.AssociationSets.Count)
    End Using
  End Sub

  ''' <summary>Every function import maps onto its stored procedure.</summary>
  <Fact>
  Public Sub FunctionImports_CallTheirStoredProcedures()
    Using store = NewStore()
      Dim container = store.MetadataWorkspace.GetEntityContainer(store.DefaultContainerName, DataSpace.CSpace)
      Assert.Equal(20, container.FunctionImports.Count)
      For Each fi In container.FunctionImports
        Using cmd As New EntityCommand($"{store.DefaultContainerName}.{fi.Name}", CType(store.Connection, EntityConnection))
          cmd.CommandType = CommandType.StoredProcedure
          For Each p In fi.Parameters
            Dim clrType = CType(p.TypeUsage.EdmType, PrimitiveType).ClrEquivalentType
            cmd.Parameters.AddWithValue(p.Name, If(clrType Is GetType(String), "", Activator.CreateInstance(clrType)))
          Next
          Assert.Equal($"[dbo].[{fi.Name}]", cmd.ToTraceString())
        End Using
      Next
    End Using
  End Sub

End Class
