Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools

Namespace Tables
''' <summary>
''' Schema for the CynoDorApplication table. It has a GUID key and a Name of up to 50 characters,
''' with no relations and no timestamp info.
''' </summary>
Public Class CynoDorApplication
    Public Const TableName As String = "CynoDorApplication"

    Public Const ColCynoDorApplicationId As String = "CynoDorApplicationID"

    Public Const ColName As String = "Name"

    Public Shared Function GetTabInfo() As TableInfo
        Dim Application As New TableInfo
        Application.TableName = TableName
        Dim CynoDorApplicationID = New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColCynoDorApplicationId,
            .DataTypeFullName = GetType(System.Guid).FullName,
            .DefaultValue = "newID()"
        }
        Application.ColumnInfos.Add(CynoDorApplicationID)

        Application.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColName,
            .DataTypeFullName = GetType(System.String).FullName,
            .ColumnSize = 50
        })

        ' The index name is built from TableName, giving "PK_CynoDorApplication".
        Application.PrimaryKey = New IndexInfo With {
            .IndexName = $"PK_{ TableName}",
            .TableName = TableName,
            .PrimaryKey = True
        }
        Application.PrimaryKey.ColumnInfos.Add(CynoDorApplicationID)

        Return Application

    End Function

End Class
End Namespace
