Option Explicit On
Option Strict On

Imports CynoDor.Extensions

Namespace Data.Tables.Gcf

    ''' <summary>
    ''' Schema of the Style table, checked by CheckConfigTables. Queries should use these column
    ''' constants so that they match the schema.
    ''' </summary>
    Public Class Style

        ''' <summary>
        ''' GetTabInfo assigns this constant as the table name, so the layout it builds describes
        ''' the table named "Style".
        ''' </summary>
        Public Const TableName As String = "Style"

        ''' <summary>
        ''' GetTabInfo adds one column for each of these eleven names, in the same order as they are
        ''' declared here.
        ''' </summary>
        Public Const ColName As String = "Name"
        Public Const ColFontfamily As String = "FontFamily"
        Public Const ColFontsize As String = "FontSize"
        Public Const ColFontbold As String = "FontBold"
        Public Const ColFontitalic As String = "FontItalic"
        Public Const ColFontunderline As String = "FontUnderline"
        Public Const ColColorred As String = "ColorRed"
        Public Const ColColorgreen As String = "ColorGreen"
        Public Const ColColorblue As String = "ColorBlue"
        Public Const ColLabel As String = "Label"
        Public Const ColEditor As String = "Editor"

        ''' <summary>
        ''' Builds the expected column layout. The Byte columns default to "0". The Boolean columns
        ''' get no default here.
        ''' </summary>
        Public Shared Function GetTabInfo() As DataTools.TableInfo
            ' A new TableInfo is built on every call, so a caller can change the result without
            ' affecting what later calls return.
            Dim tabInfo As New DataTools.TableInfo()
            tabInfo.TableName = TableName

            ' Style names are limited to 15 characters.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColName,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 15})

            ' FontFamily is text of up to 50 characters and, like Name, gets no default value.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColFontfamily,
                                    .DataTypeFullName = GetType(String).FullName,
                                    .ColumnSize = 50})

            ' As a Byte, the font size is limited to 0–255.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColFontsize,
                                    .DataTypeFullName = GetType(Byte).FullName,
                                    .DefaultValue = "0"})

            ' FontBold, FontItalic and FontUnderline are three separate Boolean columns, so any
            ' mix of them can be set at once. None of them sets DefaultValue.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColFontbold,
                                    .DataTypeFullName = GetType(Boolean).FullName})

            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColFontitalic,
                                    .DataTypeFullName = GetType(Boolean).FullName})

            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColFontunderline,
                                    .DataTypeFullName = GetType(Boolean).FullName})

            ' Each colour channel is a Byte from 0 to 255. For example, Red 255, Green 0 and Blue
            ' 0 gives pure red.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColColorred,
                                    .DataTypeFullName = GetType(Byte).FullName,
                                    .DefaultValue = "0"})

            ' Green uses the same Byte type and "0" default as Red.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColColorgreen,
                                    .DataTypeFullName = GetType(Byte).FullName,
                                    .DefaultValue = "0"})

            ' Blue completes the channel triple. Since all three channels default to "0", a row
            ' that leaves out every colour value gets 0, 0, 0, which is black.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColColorblue,
                                    .DataTypeFullName = GetType(Byte).FullName,
                                    .DefaultValue = "0"})

            ' Label and Editor are Boolean columns with no default, set up like the font flags.
            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColLabel,
                                    .DataTypeFullName = GetType(Boolean).FullName})

            tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo With {
                                    .ColumnName = ColEditor,
                                    .DataTypeFullName = GetType(Boolean).FullName})

            ' The result holds eleven columns: two String, four Byte and five Boolean.
            Return tabInfo
        End Function

    End Class

End Namespace
