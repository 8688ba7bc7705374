' Describes the LicenseLog table as a TableInfo. It holds a GUID LicenseLogID key, required
' LicenseID and UserID links, computer and file name strings, two nullable integer license type
' columns and a nullable TimeStamp. Two many-to-one relations point LicenseID at License and
' UserID at User. Each GetTabInfo call builds a new TableInfo. The relations name tables and
' columns only by string, so they depend on those names matching the target tables' own columns.
Imports CynoDor.Contracts.Data

Namespace Tables
    Public Class LicenseLog

        Public Const TableName As String = "LicenseLog"
        Public Const ColLicenseLogID As String = "LicenseLogID"
        Public Const ColLicenseID As String = "LicenseID"
        Public Const ColUserID As String = "UserID"
        Public Const ColComputerName As String = "ComputerName"
        Public Const ColFileName As String = "FileName"
        Public Const ColLicenseType As String = "LicenseType"
        Public Const ColLicenseTypeUsed As String = "LicenseTypeUsed"
        Public Const ColTimeStamp As String = "TimeStamp"

        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo

            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColLicenseLogID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            tabInfo.ColumnInfos.Add(colId)
            ' LicenseID and UserID leave AllowNull unset, unlike LicenseType, LicenseTypeUsed and
            ' TimeStamp, which set it to True.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColLicenseID, .DataTypeFullName = GetType(Guid).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName})
            ' ColumnSize caps ComputerName at 100 characters, and FileName on the next line at
            ' 255.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColComputerName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColFileName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColLicenseType, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColLicenseTypeUsed, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
            ' TimeStamp is nullable, yet it carries getdate(), the SQL Server current date
            ' function, as its default expression.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTimeStamp, .DataTypeFullName = GetType(DateTime).FullName, .AllowNull = True, .DefaultValue = "getdate()"})

            ' index
            tabInfo.PrimaryKey = New Global.CynoDor.Data.DataTools.IndexInfo With {.IndexName = $"PK_{TableName}", .TableName = TableName, .PrimaryKey = True}
            tabInfo.PrimaryKey.ColumnInfos.Add(colId)

            ' Relation
            Dim reIn As New Global.CynoDor.Data.DataTools.RelationShipInfo
            ' The parent side uses License.TableName, so renaming that constant carries over here.
            ' The column name comes from this class and equals License.ColLicenseID, since both
            ' are "LicenseID".
            reIn.PrimaryKeyTableName = License.TableName
            reIn.PrimaryKeyColumns.Add(ColLicenseID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColLicenseID)
            reIn.RelationShipType = RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            reIn = New Global.CynoDor.Data.DataTools.RelationShipInfo
            ' User has no constant here, so the literal "User" must be kept in step with that
            ' table's name. The key column is taken as UserID on both sides.
            reIn.PrimaryKeyTableName = "User"
            reIn.PrimaryKeyColumns.Add(ColUserID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColUserID)
            reIn.RelationShipType = RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            Return tabInfo
        End Function

    End Class
End Namespace
