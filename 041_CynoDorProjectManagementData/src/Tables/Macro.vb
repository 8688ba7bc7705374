' Describes the Macro table as a TableInfo. It has a GUID MacroID key, optional links to FilePath
' and TableRelation, and nullable display settings such as menu, button pad, icon, sort, type and
' ribbon parent. The primary key comes from the IndexInfo.NewPrimaryKeyIndex factory rather than a
' hand-built IndexInfo. AddTimestampInfo runs last, on the finished object. Each call returns a
' fresh TableInfo.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.ExtensionsTableInfos
Imports CynoDor.Res

Namespace Tables
    ''' <summary>
    ''' Macros.
    ''' </summary>
    Public Class Macro
        ''' <summary>
        ''' The CreatedBy, CreatedDate, ChangedBy and ChangedDate constants below get no ColumnInfo
        ''' in GetTabInfo itself. Only the columns added there by explicit Add calls appear in that
        ''' list.
        ''' </summary>
        Public Const TableName As String = "Macro"
        Public Const ColMacroID As String = "MacroID"
        Public Const ColFilePathID As String = "FilePathID"
        Public Const ColTableRelationID As String = "TableRelationID"
        Public Const ColName As String = "Name"
        Public Const ColText As String = "Text"
        Public Const ColSort As String = "Sort"
        Public Const ColMenu As String = "Menu"
        Public Const ColButtonPad As String = "ButtonPad"
        Public Const ColIcon As String = "Icon"
        Public Const ColType As String = "Type"
        Public Const ColCreatedBy As String = "CreatedBy"
        Public Const ColCreatedDate As String = "CreatedDate"
        Public Const ColChangedBy As String = "ChangedBy"
        Public Const ColChangedDate As String = "ChangedDate"
        Public Const ColParentRibbonControl As String = "ParentRibbonControl"

        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo
            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMacroID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            tabInfo.ColumnInfos.Add(colId)
            ' FilePathID and TableRelationID are nullable, so a macro may have neither link.
            ' MacroID and Name are the only columns that leave AllowNull unset.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColFilePathID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableRelationID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
            ' Name is capped at 255 characters. Text sets no ColumnSize, so it gets whatever
            ' ColumnInfo uses when no size is given.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColText, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSort, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMenu, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColButtonPad, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIcon, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColType, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
            ' ParentRibbonControl is appended last, after Type. Column order follows the Add
            ' calls, not the order in which the constants are declared.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColParentRibbonControl, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})

            ' The factory receives the same colId instance that was already added to ColumnInfos.
            tabInfo.PrimaryKey = Global.CynoDor.Data.DataTools.IndexInfo.NewPrimaryKeyIndex(TableName, colId)

            ' Relation
            Dim reIn As New Global.CynoDor.Data.DataTools.RelationShipInfo
            ' FilePath is given as a literal string, so it must match that table's name exactly.
            ' This link is declared OneToOne.
            reIn.PrimaryKeyTableName = "FilePath"
            reIn.PrimaryKeyColumns.Add(ColFilePathID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColFilePathID)
            reIn.RelationShipType = RelationShipType.OneToOne
            tabInfo.RelationShipInfos.Add(reIn)

            reIn = New Global.CynoDor.Data.DataTools.RelationShipInfo
            ' TableRelation.TableName ties this link to the TableRelation class. Its type is
            ' BasedOn rather than one of the ManyToOne, OneToOne or OneToN values used elsewhere.
            reIn.PrimaryKeyTableName = TableRelation.TableName
            reIn.PrimaryKeyColumns.Add(ColTableRelationID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColTableRelationID)
            reIn.RelationShipType = RelationShipType.BasedOn
            tabInfo.RelationShipInfos.Add(reIn)


            ' This extension comes from CynoDor.Data.ExtensionsTableInfos and is called only
            ' after the columns, primary key and relations are in place.
            tabInfo.AddTimestampInfo()

            Return tabInfo
        End Function
    End Class
End Namespace
