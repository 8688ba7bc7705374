' Describes the ListValue table's schema. GetTabInfo combines the column-name constants into a
' TableInfo that gives each column's name, .NET type and, for the text columns, a maximum length.
Namespace Config.Tables
	''' <summary>
	''' Beschreibung der Tabelle "ListValue"
	''' </summary>
	Public Class GcfListValue
		' Table name
		Public Const TableName As String = "ListValue"

		Public Const ColListId As String = "ListID"
		Public Const ColSort As String = "Sort"
		Public Const ColValue As String = "Value"
		Public Const ColText As String = "Text"

		''' <summary>
		''' Adds the columns in the order ListID, Sort, Value, Text. Only the two string columns set
		''' ColumnSize: 50 for Value and 100 for Text.
		''' </summary>
		Public Shared Function GetTabInfo() As CynoDor.Data.DataTools.TableInfo
			Dim tabinfo As New CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

			' ColListId
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColListId, .DataTypeFullName = GetType(Integer).FullName})
			' ColSort
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColSort, .DataTypeFullName = GetType(Integer).FullName})
			' ColValue
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColText
			tabinfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColText, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})

			Return tabinfo
		End Function

	End Class
End Namespace
