Imports CynoDor.Data.DataTools

Namespace Tables

	'''<summary>
	''' Accesslogging
	'''</summary>
	Public Class AccessLogging

		Public Const TableName As String = "AccessLogging"

		''' <summary>
		''' The column name of the AccessLoggingID column
		''' </summary>
		Public Const ColAccessLoggingID As String = "AccessLoggingID"

		''' <summary>
		''' The column name of the Category column
		''' </summary>
		Public Const ColCategory As String = "Category"

		''' <summary>
		''' The column name of the Class column
		''' </summary>
		Public Const ColClass As String = "Class"

		''' <summary>
		''' The column name of the Item column
		''' </summary>
		Public Const ColItem As String = "Item"

		''' <summary>
		''' The column name of the Username column
		''' </summary>
		Public Const ColUsername As String = "Username"

		''' <summary>
		''' The column name of the Date column
		''' </summary>
		Public Const ColDate As String = "Date"

		Public Shared Function GetTabInfo() As TableInfo
			Dim tab As New TableInfo
			tab.TableName = TableName


			' The primary key is filled on the server by newID() whenever an insert leaves it out.
			Dim col0 As New Global.CynoDor.Data.DataTools.ColumnInfo
				col0.ColumnName = ColAccessLoggingID
				col0.DataTypeFullName = GetType(Guid).FullName
				col0.DefaultValue = "newID()"
			tab.ColumnInfos.Add(col0)


			Dim col1 As New Global.CynoDor.Data.DataTools.ColumnInfo
				col1.ColumnName = ColCategory
				col1.DataTypeFullName = GetType(String).FullName
				col1.ColumnSize = 50
			tab.ColumnInfos.Add(col1)


			Dim col2 As New Global.CynoDor.Data.DataTools.ColumnInfo
				col2.ColumnName = ColClass
				col2.DataTypeFullName = GetType(String).FullName
				col2.ColumnSize = 50
			tab.ColumnInfos.Add(col2)


			Dim col3 As New Global.CynoDor.Data.DataTools.ColumnInfo
				col3.ColumnName = ColItem
				col3.DataTypeFullName = GetType(String).FullName
				' Item has no ColumnSize, unlike the other text columns. It is the only text
				' column that accepts NULL.
				col3.AllowNull = True
			tab.ColumnInfos.Add(col3)


			Dim col4 As New Global.CynoDor.Data.DataTools.ColumnInfo
				col4.ColumnName = ColUsername
				col4.DataTypeFullName = GetType(String).FullName
				col4.ColumnSize = 50
			tab.ColumnInfos.Add(col4)


			Dim col5 As New Global.CynoDor.Data.DataTools.ColumnInfo
				col5.ColumnName = ColDate
				col5.DataTypeFullName = GetType(DateTime).FullName
				col5.AllowNull = True
				' getdate() applies only when the column is left out of an insert. An explicit
				' NULL is stored as NULL, because the column allows it.
				col5.DefaultValue = "getdate()"
			tab.ColumnInfos.Add(col5)

			' Produces the key name "PK_AccessLogging", built on AccessLoggingID alone.
			tab.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
			tab.PrimaryKey.ColumnInfos.Add(col0)

			Return tab
		End Function
	End Class
End Namespace
