' Describes the GroupMetaData table, which holds key/value entries for a group: a GUID key, a
' required GroupID, a Key of up to 100 characters, a Value with no size set, and optional Category
' and Description. GetTabInfo builds it fresh on each call, creates the primary key through
' NewPrimaryKeyIndex, links GroupID to the Group table and adds timestamp info last.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo
Imports CynoDor.Extensions

Namespace Tables
Public Class GroupMetaData
    Public Const TableName As String = "GroupMetaData"

    Public Const ColGroupMetaDataID As String = "GroupMetaDataID"
    Public Const ColGroupID As String = "GroupID"
    Public Const ColKey As String = "Key"
    Public Const ColValue As String = "Value"
    Public Const ColCategory As String = "Category"
    Public Const ColDescription As String = "Description"


    Public Shared Function GetTabInfo() As TableInfo
        Dim TabInfo = New TableInfo With {
          .TableName = TableName
            }
        Dim PrimaryKey = New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColGroupMetaDataID,
        .DataTypeFullName = GetType(Guid).FullName,
        .DefaultValue = "newID()"
            }
        TabInfo.ColumnInfos.Add(PrimaryKey)

        ' GroupID sets no AllowNull, so unlike the UserID columns of the other tables it is not
        ' marked nullable.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
             .ColumnName = ColGroupID,
           .DataTypeFullName = GetType(Guid).FullName
           })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColKey,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 100
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColValue,
            .DataTypeFullName = GetType(String).FullName
            })
        ' Category and Description are the only optional fields, capped at 150 and 500 characters.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
           .ColumnName = ColCategory,
            .DataTypeFullName = GetType(String).FullName,
            .AllowNull = True,
            .ColumnSize = 150
           })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
           .ColumnName = ColDescription,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 500,
            .AllowNull = True
           })

        TabInfo.PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, PrimaryKey)

        Dim RelationShip As New RelationShipInfo
        ' Takes the name from the Group class's TableName constant instead of a literal, so the
        ' relation follows that constant if it changes.
        RelationShip.PrimaryKeyTableName = Group.TableName
        RelationShip.PrimaryKeyColumns.Add(ColGroupID)
        RelationShip.ForeignKeyTableName = TableName
        RelationShip.ForeignKeyColumns.Add(ColGroupID)
        RelationShip.RelationShipType = RelationShipType.ManyToManyWithParent
        TabInfo.RelationShipInfos.Add(RelationShip)

        TabInfo.AddTimestampInfo()
        Return TabInfo
    End Function
End Class
End Namespace
