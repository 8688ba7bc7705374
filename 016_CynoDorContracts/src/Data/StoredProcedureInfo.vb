Option Strict On
Option Explicit On
Option Infer Off




Namespace Data
	''' <summary> Contains information about a <strong>defined stored procedure</strong> in the databank.
	''' This is useful for SQL Generation, i.e. having the right parameters or just for informational reportings.</summary>
	''' <remarks>This class normally should not be exposed to the API.</remarks>
	Public Class StoredProcedureInfo
		Implements IStoredProcedureInfo


#Region "Properties"

#Region "Name"

		''' <summary>
		''' Plain storage like FunctionInfo but with no return-type data. Every property is Nothing
		''' until assigned and is not validated.
		''' </summary>
		Private _Name As String

		''' <see cref="IStoredProcedureInfo.Name"></see>
		Public Property Name() As String Implements IStoredProcedureInfo.Name
			Get
				Return _Name
			End Get
			Set(ByVal value As String)
				_Name = value
			End Set
		End Property

#End Region


#Region "Schema"

		Private _Schema As String

		''' <see cref="IStoredProcedureInfo.Schema"></see>
		Public Property Schema() As String Implements IStoredProcedureInfo.Schema
			Get
				Return _Schema
			End Get
			Set(ByVal value As String)
				_Schema = value
			End Set
		End Property

#End Region


#Region "Params"

		''' <summary>
		''' The parameter list is one string and is not parsed by this class.
		''' </summary>
		Private _Params As String

		''' <see cref="IStoredProcedureInfo.Params"></see>
		Public Property Params() As String Implements IStoredProcedureInfo.Params
			Get
				Return _Params
			End Get
			Set(ByVal value As String)
				_Params = value
			End Set
		End Property

#End Region


#Region "Sql"

		''' <summary>
		''' The SQL text is stored as given and is not checked against Name, Schema or Params.
		''' </summary>
		Private _Sql As String

		''' <see cref="IStoredProcedureInfo.Sql"></see>
		Public Property Sql() As String Implements IStoredProcedureInfo.Sql
			Get
				Return _Sql
			End Get
			Set(ByVal value As String)
				_Sql = value
			End Set
		End Property

#End Region


#End Region

	End Class
End Namespace
