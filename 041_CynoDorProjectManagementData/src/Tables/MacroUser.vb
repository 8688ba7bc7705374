' Describes the MacroUser table as a TableInfo that pairs a macro with a user. It has a GUID key,
' MacroUserID, plus required MacroID and UserID columns, each joined many-to-one to Macro and
' User. Every GetTabInfo call builds a new object. No index other than the primary key is
' declared, so nothing here covers the MacroID and UserID pair.
Namespace Tables
    Public Class MacroUser

        Public Const TableName As String = "MacroUser"
        Public Const ColMacroUserID As String = "MacroUserID"
        Public Const ColMacroID As String = "MacroID"
        Public Const ColUserID As String = "UserID"

        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo
            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMacroUserID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            tabInfo.ColumnInfos.Add(colId)
            ' Neither MacroID nor UserID sets AllowNull, unlike the optional columns in other
            ' tables, which set it to True.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMacroID, .DataTypeFullName = GetType(Guid).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName})

            ' index
            tabInfo.PrimaryKey = New Global.CynoDor.Data.DataTools.IndexInfo With {.IndexName = $"PK_{TableName}", .TableName = TableName, .PrimaryKey = True}
            ' The primary key is built by hand as PK_MacroUser over colId, the same ColumnInfo
            ' instance already in ColumnInfos.
            tabInfo.PrimaryKey.ColumnInfos.Add(colId)

            ' Relation
            Dim reIn As New Global.CynoDor.Data.DataTools.RelationShipInfo
            reIn.PrimaryKeyTableName = Macro.TableName
            reIn.PrimaryKeyColumns.Add(ColMacroID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColMacroID)
            ' The enum is written fully qualified because this file has no Imports for
            ' CynoDor.Contracts.Data.
            reIn.RelationShipType = Global.CynoDor.Contracts.Data.RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            reIn = New Global.CynoDor.Data.DataTools.RelationShipInfo
            reIn.PrimaryKeyTableName = "User"
            reIn.PrimaryKeyColumns.Add(ColUserID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColUserID)
            reIn.RelationShipType = Global.CynoDor.Contracts.Data.RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            Return tabInfo
        End Function
    End Class
End Namespace
