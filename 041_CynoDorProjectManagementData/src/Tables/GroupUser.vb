' Describes the GroupUser table, which ties users to groups with a status value, as a TableInfo.
' GetTabInfo adds the Guid key and the GroupID, UserID and UserStatus columns. It then sets the
' primary key and records relationships to Group and User.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class GroupUser
        Public Const TableName = "GroupUser"
        Public Const ColGroupUserID = "GroupUserID"
        Public Const ColGroupID = "GroupID"
        Public Const ColUserID = "UserID"
        ''' <summary>
        ''' UserStatus is the only column here that is neither the key nor a link.
        ''' </summary>
        Public Const ColUserStatus = "UserStatus"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupUserID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName})
            ' UserStatus is an Integer, but its default is given as the text "2", like the other
            ' defaults here, not as a number.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserStatus, .DataTypeFullName = GetType(Integer).FullName, .DefaultValue = "2"})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            ' The key holds only the GroupUserID column, not the GroupID and UserID pair.
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            Dim xRelationShipInfo As New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "Group"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColGroupID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColGroupID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)
            ' Reassigning the variable to a fresh object keeps the Group relationship already
            ' added unchanged. The User side expects a UserID column in User.
            xRelationShipInfo = New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "User"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColUserID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColUserID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)

            Return xTableInfo
        End Function
    End Class
End Namespace
