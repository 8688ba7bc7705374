' Describes the Table table as a TableInfo. It has a GUID TableID key, a required GroupID,
' optional FilePathID and DatabasePathID, and name, alias, file, style, thematic, schema, order
' and flag columns. Three relations follow: one-to-N from DatabasePath and from FilePath, and
' many-to-one to Group. AddTimestampInfo is applied after the key and relations exist.
' TableRelation, TableMetaData and TableStyle reuse TableName or the "TableID" column name, so
' changing these constants changes their relations too.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.ExtensionsTableInfos
Imports CynoDor.Res

Namespace Tables
    Public Class Table

        Public Const TableName As String = "Table"

        ''' <summary> table id. </summary>
        Public Const ColTableId As String = "TableID"

        ''' <summary>
        ''' GroupID is added without AllowNull, so the Group link is required, whereas FilePathID
        ''' and DatabasePathID are optional.
        ''' </summary>
        Public Const ColGroupId As String = "GroupID"

        ''' <summary> file path id. </summary>
        Public Const ColFilePathId As String = "FilePathID"

        ''' <summary> database path id. </summary>
        Public Const ColDatabasePathId As String = "DatabasePathID"

        ''' <summary> name. </summary>
        Public Const ColName As String = "Name"

        ''' <summary> alias name. </summary>
        Public Const ColAlias As String = "Alias"

        ''' <summary> filename name. </summary>
        Public Const ColFileName As String = "FileName"

        ''' <summary> style. </summary>
        Public Const ColStyle As String = "Style"

        ''' <summary> style as name of the thematic. </summary>
        Public Const ColThematic As String = "Thematic"

        ''' <summary> sort order. </summary>
        Public Const ColOrder As String = "Order"

        ''' <summary> sets the writerprotect flag for this table. </summary>
        Public Const ColReadOnly As String = "ReadOnly"

        ''' <summary> hide flag. </summary>
        Public Const ColHide As String = "Hide"

        ''' <summary> schema </summary>
        Public Const ColSchema As String = "Schema"

#Region "Add Tab Info"
        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo
            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            tabInfo.ColumnInfos.Add(colId)
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupId, .DataTypeFullName = GetType(Guid).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColFilePathId, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDatabasePathId, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
            ' Schema is appended right after DatabasePathID, so it sits ahead of Name in
            ' ColumnInfos even though its constant is declared last.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSchema, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColAlias, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColFileName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})
            ' Style sets no ColumnSize, unlike Thematic, which is capped at 255 characters.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColStyle, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColThematic, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})
            ' Name and Order leave AllowNull unset, as does GroupID. The other value columns all
            ' allow nulls.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColOrder, .DataTypeFullName = GetType(Integer).FullName})
            ' ReadOnly and Hide are nullable Booleans, so a value can be missing as well as True
            ' or False.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColReadOnly, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColHide, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})

            ' index
            tabInfo.PrimaryKey = Global.CynoDor.Data.DataTools.IndexInfo.NewPrimaryKeyIndex(TableName, colId)

            ' Relation
            Dim reIn As New Global.CynoDor.Data.DataTools.RelationShipInfo
            ' DatabasePath, FilePath and Group are referenced by literal names, so those strings
            ' must match the target tables exactly. Each relation uses the same column name on
            ' both sides.
            reIn.PrimaryKeyTableName = "DatabasePath"
            reIn.PrimaryKeyColumns.Add(ColDatabasePathId)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColDatabasePathId)
            ' The DatabasePath and FilePath links are OneToN, while the Group link below is
            ' ManyToOne.
            reIn.RelationShipType = RelationShipType.OneToN
            tabInfo.RelationShipInfos.Add(reIn)

            reIn = New Global.CynoDor.Data.DataTools.RelationShipInfo
            reIn.PrimaryKeyTableName = "FilePath"
            reIn.PrimaryKeyColumns.Add(ColFilePathId)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColFilePathId)
            reIn.RelationShipType = RelationShipType.OneToN
            tabInfo.RelationShipInfos.Add(reIn)

            reIn = New Global.CynoDor.Data.DataTools.RelationShipInfo
            reIn.PrimaryKeyTableName = "Group"
            reIn.PrimaryKeyColumns.Add(ColGroupId)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColGroupId)
            reIn.RelationShipType = RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            ' AddTimestampInfo comes after the relations, in the same order used for Macro and
            ' TableMetaData.
            tabInfo.AddTimestampInfo()
            Return tabInfo
        End Function
#End Region
    End Class

End Namespace
