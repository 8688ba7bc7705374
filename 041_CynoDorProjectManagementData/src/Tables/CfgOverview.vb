' Describes the CfgOverview table as a TableInfo schema: a GUID key, an optional UserID linked to
' the User table, and view settings made of a Layer name, an Active flag and Double values for
' zoom, center, position and size. GetTabInfo creates a new TableInfo on each call and appends the
' column definitions in a fixed order. It then builds the primary key index by hand from the same
' key column definition and ends with the User relation. Nothing here holds state between calls.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables
Public Class CfgOverview

    Public Const TableName As String = "CfgOverview"

    Public Const ColCfgOverviewID As String = "CfgOverviewID"
    Public Const ColUserID As String = "UserID"
    Public Const ColLayer As String = "Layer"
    Public Const ColActive As String = "Active"
    Public Const ColZoom As String = "Zoom"
    Public Const ColCenterX As String = "CenterX"
    Public Const ColCenterY As String = "CenterY"
    Public Const ColPositionX As String = "PositionX"
    Public Const ColPositionY As String = "PositionY"
    Public Const ColWidth As String = "Width"
    Public Const ColHeight As String = "Height"

    Public Shared Function GetTabInfo() As TableInfo
        Dim TabInfo = New TableInfo With {
          .TableName = TableName
            }
        ' Kept in a variable because the same key definition goes both into the column list and
        ' into the primary key index below; the default is given as the expression text "newID()"
        ' rather than as a Guid value.
        Dim PrimaryKey = New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColCfgOverviewID,
            .DataTypeFullName = GetType(Guid).FullName,
            .DefaultValue = "newID()"
            }
        TabInfo.ColumnInfos.Add(PrimaryKey)

        ' Nullable, so a row can exist without a user; it is also the column that the User
        ' relation at the end refers to on both sides.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColUserID,
            .DataTypeFullName = GetType(Guid).FullName,
            .AllowNull = True
            })

        ' Layer is required text of up to 254 characters here, unlike the 50 used for the layer
        ' column in the CfgMass table.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColLayer,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 254
            })
        ' Active, Zoom, CenterX and CenterY set no AllowNull, so unlike the position and size
        ' columns that follow they are not marked nullable.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColActive,
            .DataTypeFullName = GetType(Boolean).FullName
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColZoom,
            .DataTypeFullName = GetType(Double).FullName
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
                             .ColumnName = ColCenterX,
                             .DataTypeFullName = GetType(Double).FullName
                             })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
                     .ColumnName = ColCenterY,
                     .DataTypeFullName = GetType(Double).FullName
                     })
        ' PositionX, PositionY, Width and Height are the only nullable Double columns in this
        ' table.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
                             .ColumnName = ColPositionX,
                             .DataTypeFullName = GetType(Double).FullName,
                             .AllowNull = True
                             })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
                     .ColumnName = ColPositionY,
                     .DataTypeFullName = GetType(Double).FullName,
                     .AllowNull = True
                     })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
                             .ColumnName = ColWidth,
                             .DataTypeFullName = GetType(Double).FullName,
                             .AllowNull = True
                             })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
                     .ColumnName = ColHeight,
                     .DataTypeFullName = GetType(Double).FullName,
                     .AllowNull = True
                     })

        ' The index name is built from TableName, giving "PK_CfgOverview"; its column list is
        ' filled in the next step.
        TabInfo.PrimaryKey = New IndexInfo With {
            .IndexName = $"PK_{TableName}",
            .TableName = TableName,
                                .PrimaryKey = True
                                }
        TabInfo.PrimaryKey.ColumnInfos.Add(PrimaryKey)

        ' The relation names the User table by a string literal and uses UserID as the column on
        ' both the primary and the foreign side.
        Dim RelationShip As New RelationShipInfo
        RelationShip.PrimaryKeyTableName = "User"
        RelationShip.PrimaryKeyColumns.Add(ColUserID)
        RelationShip.ForeignKeyTableName = TableName
        RelationShip.ForeignKeyColumns.Add(ColUserID)
        RelationShip.RelationShipType = RelationShipType.ManyToManyWithParent
        TabInfo.RelationShipInfos.Add(RelationShip)

        Return TabInfo
    End Function
End Class
End Namespace
