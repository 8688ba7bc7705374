' Describes the MetaDataConfig table as a TableInfo with nine columns. These are a Guid key, text
' fields for type, name, data type, description, default value, allowed values and category, and a
' Boolean Hide flag. GetTabInfo defines no relationships, so the result carries only columns and
' the primary key.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools

Namespace Tables

    Public Class MetaDataConfig

        Public Const TableName = "MetaDataConfig"
        ''' <summary>
        ''' The constant name ends in Id, but its value, the actual column name, ends in ID.
        ''' </summary>
        Public Const ColMetaDataConfigId = "MetaDataConfigID"
        Public Const ColTyp = "Typ"
        Public Const ColName = "Name"
        Public Const ColDataType = "DataType"
        Public Const ColDescription = "Description"
        Public Const ColDefaultValue = "DefaultValue"
        Public Const ColValues = "Values"
        Public Const ColHide = "Hide"
        Public Const ColCategory = "Category"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMetaDataConfigId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTyp, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataType, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            ' Description and Values allow 500 characters, five times the 100 allowed for Typ,
            ' Name, DataType and DefaultValue.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 500})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDefaultValue, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValues, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 500})
            ' Hide is Boolean, but its default is written as the text "0", in the same string form
            ' as every other default here.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColHide, .DataTypeFullName = GetType(Boolean).FullName, .DefaultValue = "0"})
            ' Category's default text is a single space, not an empty string. At 150 characters it
            ' is larger than the 100-character text columns.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCategory, .DataTypeFullName = GetType(String).FullName, .DefaultValue = " ", .ColumnSize = 150})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            ' The key reuses the MetaDataConfigID column built first.
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            Return xTableInfo
        End Function

    End Class
End Namespace
