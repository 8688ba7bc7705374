Namespace Config.Tables
	''' <summary>
	''' Beschreibung der Tabelle "gmTempTable"
	''' </summary>
	Public Class GmTempTable
		Inherits DataTable

		' Table name
		Public Const Name As String = "gmTempTable"

		' Colnames
		Public Const ColTableName As String = "TableName"
		Public Const ColType As String = "Type"

		''' <summary>
		''' Class instanziieren
		''' </summary>
		Public Sub New()
			' TableName has a MaxLength of 40, so assigning a longer string to that column throws
			' an ArgumentException.
			MyBase.TableName = Name
			' TableName
			Columns.Add(New DataColumn(ColTableName, GetType(String)) With {.MaxLength = 40})
			' Type
			Columns.Add(New DataColumn(ColType, GetType(Integer)))
		End Sub


		''' <summary>
		''' Decorator klasse für das Zugriff auf die Spalten der Tabelle gmTempTable
		''' </summary>
		Public Class GmTempTableRow
			Inherits DataRow

			Friend Sub New(ByVal builder As DataRowBuilder)
				MyBase.New(builder)
			End Sub

			''' <summary>
			''' Spalte <see cref="ColTableName" />
			''' </summary>
			Public Property TableName() As String
				Get
					' CType of DBNull to String throws an InvalidCastException, so a row with a
					' null TableName fails on read, and the same holds for Type.
					Return CType(Me(ColTableName), String)
				End Get
				Set(ByVal Value As String)
					Me(ColTableName) = Value
				End Set
			End Property

			''' <summary>
			''' Spalte <see cref="ColType" />
			''' </summary>
			Public Property Type() As Integer
				Get
					Return CType(Me(ColType), Integer)
				End Get
				Set(ByVal Value As Integer)
					Me(ColType) = Value
				End Set
			End Property

		End Class

	End Class
End Namespace
