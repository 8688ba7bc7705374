' Describes the MetaRelationen table's schema. GetTabInfo combines the column-name constants into
' a TableInfo that gives each column's name, .NET type and, for the text columns, size and
' nullability.
Namespace Config.Tables
	''' <summary>
	''' Beschreibung der Tabelle "MetaRelationen"
	''' </summary>
	Public Class GcfMetaRelationen
		' Table name
		Public Const TableName As String = "MetaRelationen"

		Public Const ColId As String = "ID"
		Public Const ColTable As String = "Table"
		Public Const ColKey As String = "Key"
		Public Const ColValue As String = "Value"

		''' <summary>
		''' Table, Key and Value set AllowNull = False, while ID leaves AllowNull at the ColumnInfo
		''' default. Value allows 254 characters, against 50 for Table and Key.
		''' </summary>
		Public Shared Function GetTabInfo() As CynoDor.Data.DataTools.TableInfo
			Dim tabinfo As New CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

			' ColId
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColId, .DataTypeFullName = GetType(Integer).FullName})
			' ColTable
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColTable, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
			' ColKey
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
			' ColValue
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = False})

			Return tabinfo
		End Function

	End Class
End Namespace
