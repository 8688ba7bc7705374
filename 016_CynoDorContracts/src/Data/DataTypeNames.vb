Option Explicit On
Option Strict On
Option Infer Off

Namespace Data
	''' <summary> Contains well-know or often used names of data types </summary>
	Public Class DataTypeNames
		''' <summary> Contains the geometric field type name. </summary>
		Public Const GeometryTypeName As String = "geometry"

		''' <summary> Contains the names of fields that contain geometric data </summary>
		Public Shared ReadOnly GeometryTypeFullNames As String() = New String() {
			GeometryTypeName.ToLower(),
			"microsoft.sqlserver.types.sqlgeometry",
			"oracle.types.sdogeometry",
			"devart.data.oracle.oracleobject",
			"npgsqldbtype.geometry",
			"npgsqltypes.postgisgeometry"
		}

	End Class
End Namespace
