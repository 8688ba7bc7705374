Option Explicit On
Option Strict On

Imports CynoDor.Contracts.Data
Imports CynoDor.Extensions.DataTools

Namespace Data.Tables.Gcf

    ''' <summary>
    ''' Schema of the TabellenDefinition table, checked by CheckConfigTables.
    ''' </summary>
    Public Class TabellenDefinition

        ''' <summary>
        ''' GetTabInfo assigns this constant as the table name in the layout it builds.
        ''' </summary>
        Public Const TableName As String = "TabellenDefinition"

        ''' <summary>
        ''' GetTabInfo adds the eight columns named here in the same order as they are declared.
        ''' </summary>
        Public Const ColTabelle As String = "Tabelle"
        Public Const ColSchluesselspalte As String = "SchluesselSpalte"
        Public Const ColSelectby As String = "SelectBy"
        Public Const ColMinzoom As String = "MinZoom"
        Public Const ColShowselection As String = "ShowSelection"
        Public Const ColSelectby2 As String = "SelectBy2"
        Public Const ColSelectby3 As String = "SelectBy3"
        Public Const ColTabellenTyp As String = "TabellenTyp"

        ''' <summary>
        ''' Builds the expected layout of this table. TableInfo and ColumnInfo are named without a
        ''' prefix here because DataTools is imported.
        ''' </summary>
        Public Shared Function GetTabInfo() As TableInfo
            ' A new instance is returned on each call, so callers can change it without affecting
            ' later calls.
            Dim tabInfo As New TableInfo()
            tabInfo.TableName = TableName

            ' The table name and the key column name are each limited to 50 characters.
            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColTabelle,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 50})

            ' The key column name has the same String type and 50-character limit as the table
            ' name.
            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColSchluesselspalte,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 50})

            ' SelectBy, SelectBy2 and SelectBy3 each hold up to 254 characters.
            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColSelectby,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 254})

            ' MinZoom is an Integer column with no size and no default.
            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColMinzoom,
                                    .DataTypeFullName = GetType(Integer).FullName})

            ' ShowSelection is a Boolean column and sets no DefaultValue.
            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColShowselection,
                                    .DataTypeFullName = GetType(Boolean).FullName})

            ' SelectBy2 and SelectBy3 repeat the String type and 254-character limit of SelectBy,
            ' and none of the three has a default.
            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColSelectby2,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 254})

            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColSelectby3,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 254})

            ' TabellenTyp is the only text column here with a default. Rows that set no value get
            ' an empty string.
            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColTabellenTyp,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 50,
                                    .DefaultValue = ""})


            ' The result holds six String columns, one Integer column and one Boolean column.
            ' TabellenTyp, the last column added, is the only one with a default.
            Return tabInfo
        End Function

    End Class

End Namespace
