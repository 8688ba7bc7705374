' Defines the schema of the Style table: its name, one constant per column, and a TableInfo that
' lists each column with its type, size and default. The column names are the same ones
' GcfStyleInfo reads.
Namespace Config.Tables
Public Class GcfStyle

    Public Const TableName As String = "Style"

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
    ''' Columns are added in a fixed order. Only the two string columns get a size, and only
    ''' FontSize and the colour columns get a default.
    ''' </summary>
    Public Shared Function GetTabInfo() As Data.DataTools.TableInfo
        Dim tabInfo As New Data.DataTools.TableInfo With {.TableName = TableName}
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 15})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColFontfamily, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        ' A FontSize default of "0" is the value GcfStyleInfo.GetFont treats as "use the dialog
        ' font size".
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColFontsize, .DataTypeFullName = GetType(Byte).FullName, .DefaultValue = "0"})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColFontbold, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColFontitalic, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColFontunderline, .DataTypeFullName = GetType(Boolean).FullName})
        ' Where these defaults fill a new row, the colour cells are not null, so
        ' GcfStyleInfo.GetColor yields black (0, 0, 0) rather than the system text colour.
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColColorred, .DataTypeFullName = GetType(Byte).FullName, .DefaultValue = "0"})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColColorgreen, .DataTypeFullName = GetType(Byte).FullName, .DefaultValue = "0"})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColColorblue, .DataTypeFullName = GetType(Byte).FullName, .DefaultValue = "0"})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColLabel, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New Data.DataTools.ColumnInfo With {.ColumnName = ColEditor, .DataTypeFullName = GetType(Boolean).FullName})
        Return tabInfo
    End Function
End Class
End Namespace
