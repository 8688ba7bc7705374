' Describes the StaticLabel table as a TableInfo. Each row belongs to a group through GroupID and
' carries a MapLayer text, an optional sort number and four optional Data columns. GetTabInfo sets
' the primary key and records one Identification relationship to Group.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class StaticLabel
        Public Const TableName = "StaticLabel"
        Public Const ColStaticLabelID = "StaticLabelID"
        Public Const ColGroupID = "GroupID"
        Public Const ColMapLayer = "MapLayer"
        Public Const ColSort = "Sort"
        Public Const ColDataText = "DataText"
        Public Const ColDataMax = "DataMax"
        Public Const ColDataSelect = "DataSelect"
        Public Const ColDataShow = "DataShow"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColStaticLabelID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            ' GroupID sets neither AllowNull nor a default, unlike every column after MapLayer.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupID, .DataTypeFullName = GetType(Guid).FullName})
            ' MapLayer and DataText both cap at 32 characters, while DataSelect gets 255.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMapLayer, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32})
            ' Sort is a nullable Integer, so a row may have no position.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSort, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataText, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True}) '(Alias)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataMax, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True}) '(Anzahl Themen im Haupteil gezeigt)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataSelect, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True}) '(Themen als Array)
            ' DataShow is a nullable Boolean, so it can hold three states: true, false and null.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataShow, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True}) '(von Benutzer sichtbar)
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            ' The key is the StaticLabelID column alone, so as far as the key goes, one group may
            ' have many rows here.
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            Dim xRelationShipInfo As New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "Group"
            ' The Group table is expected to name its key column GroupID, because the same
            ' constant fills both sides.
            xRelationShipInfo.PrimaryKeyColumns.Add(ColGroupID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColGroupID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)

            Return xTableInfo
        End Function
    End Class
End Namespace
