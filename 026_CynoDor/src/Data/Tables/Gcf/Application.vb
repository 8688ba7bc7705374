' Describes the Application table's schema. Each column name is a string constant, and GetTabInfo
' puts those constants into a DataTools.TableInfo with a .NET type name for every column and a
' size for the text columns. The schema takes its names straight from the constants, so changing a
' constant's value renames that column in the schema and in any code that uses the constant.
' Nothing is stored between calls, and the class needs no setup before GetTabInfo is called.
Imports CynoDor.Contracts.Data

Namespace Data.Tables.Gcf
Public Class Application

    ''' <summary>
    ''' This value becomes TableInfo.TableName in GetTabInfo.
    ''' </summary>
    Public Const TableName As String = "Application"

    Public Const ColId As String = "ID"

    Public Const ColName As String = "Name"

    Public Const ColIcon As String = "Icon"

    Public Const ColHelpfile As String = "HelpFile"

    Public Const ColCopyright As String = "Copyright"

    Public Const ColCompany As String = "Company"

    Public Const ColVersion As String = "Version"

    Public Const ColPlugin As String = "PlugIn"

    Public Const ColNostartUpdate As String = "NoStartUpdate"

    Public Const ColShowcontrolId As String = "ShowControlID"

    Public Const ColKarteiDirektButton As String = "KarteiDirektButton"

    Public Const ColCopyNewObject As String = "CopyNewObject"

    Public Const ColObjektgestalungKartei As String = "ObjektgestaltungKartei"

    Public Const ColObjektgestalung As String = "Objektgestaltung"

    Public Const ColKeineBemInLegende As String = "KeineBemInLegende"

    Public Const ColHistorietabelle As String = "HistorieTabelle"

    Public Const ColHistoriemanuell As String = "HistorieManuell"

    ''' <summary>
    ''' The constant's name and its value differ. The schema gets the value
    ''' "HistorieBearbeiterSpalten".
    ''' </summary>
    Public Const ColHistoriecolumnnames As String = "HistorieBearbeiterSpalten"

    Public Const ColProjektverwaltung As String = "Projektverwaltung"

    Public Const ColMultiusermapedit As String = "MultiUserMapEdit"

    Public Const ColStartmakro As String = "StartMakro"

    ''' <summary>
    ''' Builds a new TableInfo on every call, so a caller that changes the returned object does not
    ''' affect later calls. Columns enter ColumnInfos in the order of these Add calls, not the order
    ''' the constants are declared. Each type is stored as a full type name string, for example
    ''' GetType(Integer).FullName gives "System.Int32". Only string columns set ColumnSize. Numeric
    ''' and Boolean columns keep ColumnInfo's default size, and no column here sets AllowNull.
    ''' </summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As New DataTools.TableInfo
        tabInfo.TableName = TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColId, .DataTypeFullName = GetType(Integer).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 30})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColIcon, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHelpfile, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColCopyright, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColCompany, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        ' Version is typed as Double ("System.Double") rather than text, so it holds a number such
        ' as 2.5, not a free-form version string.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColVersion, .DataTypeFullName = GetType(Double).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColPlugin, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColNostartUpdate, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColShowcontrolId, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColKarteiDirektButton, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColCopyNewObject, .DataTypeFullName = GetType(Boolean).FullName})
        ' Objektgestaltung is added before ObjektgestaltungKartei, the reverse of how the
        ' constants are declared. The column order in ColumnInfos follows these calls.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColObjektgestalung, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColObjektgestalungKartei, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColKeineBemInLegende, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHistorietabelle, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHistoriemanuell, .DataTypeFullName = GetType(Boolean).FullName})
        ' At 100 this text column is wider than the other 50-character columns in this table,
        ' apart from Icon at 254 and StartMakro.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColHistoriecolumnnames, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColProjektverwaltung, .DataTypeFullName = GetType(Boolean).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColMultiusermapedit, .DataTypeFullName = GetType(Boolean).FullName})
        ' StartMakro gets the size 536870910, far above the 30 to 254 used for every other text
        ' column in this table.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColStartmakro, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 536870910})
        Return tabInfo
    End Function

End Class
End Namespace
