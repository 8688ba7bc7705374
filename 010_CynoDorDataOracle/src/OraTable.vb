Imports CynoDor.Contracts.Data

''' <summary>
''' Tabelle oder Sicht eines Oracle-Schemas (nach der C#-Fassung in 029).
''' </summary>
Public Class OraTable
	Implements ITable

	Public Property Name As String Implements ITable.Name
	Public Property Schema As String Implements ITable.Schema
	Public Property TableTypeName As String Implements ITable.TableTypeName

	''' <summary>
	''' Jeder andere Typname, auch Nothing, ergibt Unknown.
	''' </summary>
	Public ReadOnly Property TableType As DbTableType Implements ITable.TableType
		Get
			Select Case TableTypeName
				Case "BASE TABLE"
					Return DbTableType.Table
				Case "VIEW"
					Return DbTableType.View
				Case Else
					Return DbTableType.Unknown
			End Select
		End Get
	End Property

	Public ReadOnly Property TableTypeDescription As String Implements ITable.TableTypeDescription
		Get
			Select Case TableType
				Case DbTableType.Table
					Return "Oracle Tabelle"
				Case DbTableType.View
					Return "Oracle Sicht"
				Case Else
					Return "Oracle Unbekannt"
			End Select
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return Name
	End Function
End Class
