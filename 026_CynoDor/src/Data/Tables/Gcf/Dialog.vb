' Describes the Dialog table's schema. String constants name the table and its columns, and
' GetTabInfo assembles them into a new DataTools.TableInfo on each call. The column types are
' Integer, Byte, Boolean and String with a size. Column order follows the Add calls, and every
' column name in the schema is read from one of these constants.
Imports CynoDor.Contracts.Data

Namespace Data.Tables.Gcf
Public Class Dialog

    Public Const TableName As String = "Dialog"

    Public Const ColId As String = "ID"

    Public Const ColTitel As String = "Titel"

    Public Const ColTabelle As String = "Tabelle"

    Public Const ColZeilenabstand As String = "ZeilenAbstand"

    Public Const ColSpaltenabstand As String = "SpaltenAbstand"

    Public Const ColLfdnrueberschrift As String = "LfdNrUeberschrift"

    Public Const ColUeberschrift As String = "Ueberschrift"

    Public Const ColNurlesen As String = "NurLesen"

    Public Const ColHauptdialog As String = "HauptDialog"

    Public Const ColStyle As String = "Style"

    Public Const ColDocking As String = "Docking"

    ''' <summary>
    ''' The constant is called ColPrimaryKey, but its value, and so the column name in the schema,
    ''' is "Schluesselspalte". It is a 254-character text column.
    ''' </summary>
    Public Const ColPrimaryKey As String = "Schluesselspalte"

    Public Const ColGrafiktabelle As String = "Grafiktabelle"

    Public Const ColNodialogopenupdate As String = "NoDialogOpenUpdate"

    Public Const ColAutostylespalte As String = "AutoStyleSpalte"

    Public Const ColHasreport As String = "HasReport"

    Public Const ColDeletable As String = "Deletable"

    Public Const ColHelpid As String = "HelpID"

    Public Const ColMinzoom As String = "MinZoom"

    Public Const ColSizable As String = "Sizable"

    Public Const ColUeberschriftimmer As String = "UeberschriftImmer"

    Public Const ColCondition As String = "Condition"

    Public Const ColReport As String = "Report"

    ''' <summary>
    ''' Builds the TableInfo fresh on each call, so changes made to the returned object are not seen
    ''' by later calls. String columns set ColumnSize, and all other columns keep ColumnInfo's
    ''' default. AllowNull is never set here.
    ''' </summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As New DataTools.TableInfo
        tabInfo.TableName = TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTitel, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTabelle, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        ' ZeilenAbstand and SpaltenAbstand are Byte ("System.Byte"), so each holds 0 to 255.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColZeilenabstand, .DataTypeFullName = GetType(Byte).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColSpaltenabstand, .DataTypeFullName = GetType(Byte).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColLfdnrueberschrift, .DataTypeFullName = GetType(Boolean).FullName})
        ' Ueberschrift gets the size 536870910, far above the 50 and 254 used for the other text
        ' columns in this table.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColUeberschrift, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 536870910})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColNurlesen, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHauptdialog, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColStyle, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        ' Docking is stored as a Byte between 0 and 255, not as text or Boolean.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColDocking, .DataTypeFullName = GetType(Byte).FullName})
        ' At 254 characters this is one of the three widest text columns here, alongside Condition
        ' and Report.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColPrimaryKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColGrafiktabelle, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColNodialogopenupdate, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColAutostylespalte, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHasreport, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColDeletable, .DataTypeFullName = GetType(Boolean).FullName})
        ' HelpID and MinZoom are full Integers ("System.Int32"), unlike the Byte spacing and
        ' Docking columns.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHelpid, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColMinzoom, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColSizable, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColUeberschriftimmer, .DataTypeFullName = GetType(Boolean).FullName})
        ' Condition and Report are both text limited to 254 characters, the last two columns
        ' added.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColCondition, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColReport, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254})
        Return tabInfo
    End Function

End Class
End Namespace
