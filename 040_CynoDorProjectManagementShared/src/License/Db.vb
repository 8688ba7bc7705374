' A DataBase subclass built from connection info that exposes ExecuteScalar publicly by shadowing
' it and passing the command text through.
Imports CynoDor.Project.ManagementData

Namespace License
	Public Class Db
		Inherits DataBase

		Public Sub New(ByVal connectionInfo As EntityConnectionInfo)
			MyBase.New(connectionInfo)
		End Sub

		Public Shadows Function ExecuteScalar(ByVal cmdText As String) As Object
			Return MyBase.ExecuteScalar(cmdText)
		End Function
	End Class
End Namespace
