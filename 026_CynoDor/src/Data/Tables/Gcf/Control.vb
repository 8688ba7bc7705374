' Describes the Control table's schema. String constants name the table and its columns, and
' GetTabInfo turns them into a DataTools.TableInfo in one fixed column order. The three Integer
' columns ID, DialogID and ParentControlID come first, followed by a mix of Byte, Boolean, Short
' and sized String columns. Every name in the schema is read from a constant, so renaming a
' constant's value renames that column everywhere the constant is used.
Imports CynoDor.Contracts.Data

Namespace Data.Tables.Gcf
Public Class Control

    Public Const TableName As String = "Control"

    Public Const ColId As String = "ID"

    ''' <summary>
    ''' This column is typed Integer, the same type Dialog.GetTabInfo gives Dialog's ID column.
    ''' </summary>
    Public Const ColDialogId As String = "DialogID"

    ''' <summary>
    ''' This column is typed Integer, the same type as this table's own ID column.
    ''' </summary>
    Public Const ColParentControlId As String = "ParentControlID"

    Public Const ColZeile As String = "Zeile"

    Public Const ColSpalte As String = "Spalte"

    Public Const ColText1 As String = "Text1"

    Public Const ColBreite1 As String = "Breite1"

    Public Const ColOben1 As String = "Oben1"

    Public Const ColDbspalte As String = "DBSpalte"

    Public Const ColHoehe As String = "Hoehe"

    Public Const ColBreite As String = "Breite"

    Public Const ColText2 As String = "Text2"

    Public Const ColBreite2 As String = "Breite2"

    Public Const ColTyp As String = "Typ"

    Public Const ColZugriff As String = "Zugriff"

    Public Const ColStyle As String = "Style"

    Public Const ColFunktion As String = "Funktion"

    Public Const ColFormat As String = "Format"

    Public Const ColSortierung As String = "Sortierung"

    Public Const ColTrigger As String = "Trigger"

    Public Const ColTooltip As String = "Tooltip"

    ''' <summary>
    ''' Returns a new TableInfo on each call. Column order follows these Add calls. String columns
    ''' carry a ColumnSize, and every other column keeps ColumnInfo's default size. AllowNull is
    ''' never set here, so each column keeps ColumnInfo's default.
    ''' </summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As New DataTools.TableInfo
        tabInfo.TableName = TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColDialogId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColParentControlId, .DataTypeFullName = GetType(Integer).FullName})
        ' Zeile and Spalte use Byte ("System.Byte"), so they only hold 0 to 255. A value such as
        ' 300 or -1 does not fit this type.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColZeile, .DataTypeFullName = GetType(Byte).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColSpalte, .DataTypeFullName = GetType(Byte).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColText1, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColBreite1, .DataTypeFullName = GetType(Byte).FullName})
        ' Oben1 is Boolean, unlike the Byte width columns Breite1 and Breite2 that come before and
        ' after it.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColOben1, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColDbspalte, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 70})
        ' Hoehe and Breite are also Byte, limited to 0 to 255.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHoehe, .DataTypeFullName = GetType(Byte).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColBreite, .DataTypeFullName = GetType(Byte).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColText2, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColBreite2, .DataTypeFullName = GetType(Byte).FullName})
        ' Typ and Style are the narrowest text columns at 15 characters.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTyp, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 15})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColZugriff, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColStyle, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 15})
        ' Funktion is given the size 536870910, far above the 15 to 100 used by the other text
        ' columns here.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColFunktion, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 536870910})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColFormat, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        ' Sortierung and Trigger are Short ("System.Int16"), so they range from -32768 to 32767.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColSortierung, .DataTypeFullName = GetType(Short).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTrigger, .DataTypeFullName = GetType(Short).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTooltip, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        Return tabInfo
    End Function

End Class
End Namespace
