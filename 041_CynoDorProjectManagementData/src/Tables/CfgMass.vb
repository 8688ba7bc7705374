' Describes the CfgMass table as a TableInfo schema for the data tools: a GUID key, an optional
' UserID, a required Layer text, and a set of built columns P1–P3 and F1–F5. GetTabInfo builds a
' fresh TableInfo on each call, adds the columns in order, then gives the primary key index the
' same key column definition and links UserID to the User table. Callers address columns through
' the public Col constants, but the P and F prefixes are private, so those columns can only be
' reached by their built names.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables
Public Class CfgMass

    Public Const TableName As String = "CfgMass"

    Public Const ColCfgMassID As String = "CfgMassID"
    Public Const ColUserID As String = "UserID"
    Public Const ColLayer As String = "Layer"

    ' on Demand
    Private Const ColP As String = "P"
    Private Const ColF As String = "F"


    Public Shared Function GetTabInfo() As TableInfo
        Dim TabInfo = New TableInfo With {
          .TableName = TableName
            }
        Dim PrimaryKey = New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColCfgMassID,
            .DataTypeFullName = GetType(Guid).FullName,
            .DefaultValue = "newID()"
            }
        TabInfo.ColumnInfos.Add(PrimaryKey)

        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColUserID,
            .DataTypeFullName = GetType(Guid).FullName,
            .AllowNull = True
            })

        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColLayer,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 50
            })

        ' Produces P1, P2 and P3, all nullable integers; changing the loop bounds changes how many
        ' P columns exist.
        For I = 1 To 3
            TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = $"{ColP}{I}",
            .DataTypeFullName = GetType(Integer).FullName,
            .AllowNull = True
            })
        Next

        ' F1 is set apart from the F loop because it alone is nullable text of up to 100
        ' characters; the interpolation of "F" and 1 gives "F1".
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = $"{ColF}{1}",
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 100,
            .AllowNull = True
            })

        ' Starts at 2 so F1 is not added twice, yielding F2 through F5 as nullable integers.
        For I = 2 To 5
            TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = $"{ColF}{I}",
            .DataTypeFullName = GetType(Integer).FullName,
            .AllowNull = True
            })
        Next

        TabInfo.PrimaryKey = New IndexInfo With {
            .IndexName = $"PK_{TableName}",
            .TableName = TableName,
            .PrimaryKey = True
            }
        TabInfo.PrimaryKey.ColumnInfos.Add(PrimaryKey)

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
