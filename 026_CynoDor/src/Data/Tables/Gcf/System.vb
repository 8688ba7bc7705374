' Describes the System table, which has an integer ID column and a double IDVersion column, as a
' TableInfo that schema checks can compare with the database. GetTabInfo builds a new TableInfo on
' each call, so callers get their own instance.
Option Explicit On
Option Strict On

Imports CynoDor.Contracts.Data
Imports CynoDor.Extensions.DataTools

Namespace Data.Tables.Gcf

    Public Class System

        Public Const TableName As String = "System"

        Public Const ColId As String = "ID"
        Public Const ColVersion As String = "IDVersion"

        ''' <summary>
        ''' Column order here is ID first, then IDVersion.
        ''' </summary>
        Public Shared Function GetTabInfo() As TableInfo
            Dim tabInfo As New TableInfo()
            tabInfo.TableName = TableName

            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColId,
                                    .DataTypeFullName = GetType(Integer).FullName})

            tabInfo.ColumnInfos.Add(New ColumnInfo With {
                                    .ColumnName = ColVersion,
                                    .DataTypeFullName = GetType(Double).FullName})

            Return tabInfo
        End Function

    End Class

End Namespace
