' Describes the GroupCollection table: a GUID key, optional links to a user and a user group, a
' required Name and MapSize, map command and settings text, XML metadata and a LastOpened time.
' GetTabInfo builds a new TableInfo on each call, adds the columns and creates the primary key
' with NewPrimaryKeyIndex. It then declares one relation to User and one to UserGroup, and ends by
' adding timestamp info with LastOpened passed in. The System.Xml.Linq import serves
' GetType(XElement) on the MetaData column.
Imports System.Xml.Linq
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo
Imports CynoDor.Extensions

Namespace Tables
Public Class GroupCollection

    Public Const TableName As String = "GroupCollection"

    Public Const ColGroupCollectionID As String = "GroupCollectionID"
    Public Const ColUserID As String = "UserID"
    Public Const ColName = "Name"
    Public Const ColMapSize As String = "MapSize"
    Public Const ColMapCommand As String = "MapCommand"
    Public Const ColMapSettings As String = "MapSettings"
    Public Const ColMetaData As String = "MetaData"
    Public Const ColLastOpened As String = "LastOpened"
    Public Const ColUserGroupID As String = "UserGroupID"

    Public Shared Function GetTabInfo() As TableInfo
        Dim TabInfo = New TableInfo With {
          .TableName = TableName
            }
        Dim PrimaryKey = New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColGroupCollectionID,
            .DataTypeFullName = GetType(Guid).FullName,
            .DefaultValue = "newID()"
            }
        TabInfo.ColumnInfos.Add(PrimaryKey)

        ' Both UserID and UserGroupID are nullable, so a row may belong to a user, a group, both
        ' or neither; each one is the foreign key of one relation below.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColUserID,
            .DataTypeFullName = GetType(Guid).FullName,
            .AllowNull = True
            })
        ' ukändare Aufbau
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColUserGroupID,
            .DataTypeFullName = GetType(Guid).FullName,
            .AllowNull = True
            })

        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColName,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 100
            })

        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColMapSize,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 100
            })
        ' MapCommand and MapSettings set no ColumnSize, so no length is given to the schema for
        ' them, and they are not marked nullable.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColMapCommand,
            .DataTypeFullName = GetType(String).FullName
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColMapSettings,
            .DataTypeFullName = GetType(String).FullName
            })

        ' The type is recorded as the full name of XElement, so consumers see an XML type rather
        ' than plain text for this column.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
           .ColumnName = ColMetaData,
           .DataTypeFullName = GetType(XElement).FullName,
           .AllowNull = True
           })

        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
                                 .ColumnName = ColLastOpened,
                                 .DataTypeFullName = GetType(System.DateTime).FullName,
                                 .AllowNull = True
                                 })

        TabInfo.PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, PrimaryKey)


        ' zum User
        Dim RelationShip As New RelationShipInfo
        RelationShip.PrimaryKeyTableName = "User"
        RelationShip.PrimaryKeyColumns.Add(ColUserID)
        RelationShip.ForeignKeyTableName = TableName
        RelationShip.ForeignKeyColumns.Add(ColUserID)
        RelationShip.RelationShipType = RelationShipType.ManyToManyWithParent
        TabInfo.RelationShipInfos.Add(RelationShip)

        ' zur User-Gruppe
        Dim RelationShip2 As New RelationShipInfo
        RelationShip2.PrimaryKeyTableName = "UserGroup"
        RelationShip2.PrimaryKeyColumns.Add(ColUserGroupID)
        RelationShip2.ForeignKeyTableName = TableName
        RelationShip2.ForeignKeyColumns.Add(ColUserGroupID)
        RelationShip2.RelationShipType = RelationShipType.ManyToManyWithParent
        TabInfo.RelationShipInfos.Add(RelationShip2)

        ' Passes the LastOpened column name to the timestamp helper; LastOpened is also declared
        ' above as its own nullable DateTime column.
        TabInfo.AddTimestampInfo(ColLastOpened)
        Return TabInfo
    End Function

End Class
End Namespace
