Option Strict On
Option Explicit On
Option Infer Off




Namespace Data
	''' <summary> Contains information about a <strong>defined function</strong> in the databank.
	''' This is useful for SQL Generation, i.e. having the right parameters or just for informational reportings.</summary>
	''' <remarks>This class normally should not be exposed to the API.</remarks>
	Public Class FunctionInfo
		Implements IFunctionInfo

#Region "Properties"

		''' <summary>
		''' Every property in this class is plain storage with no validation. Unset strings stay
		''' Nothing and the numeric properties stay 0.
		''' </summary>
		Private _Name As String
		''' <see cref="IFunctionInfo.Name"></see>
		Public Property Name() As String Implements IFunctionInfo.Name
			Get
				Return _Name
			End Get
			Set(ByVal value As String)
				_Name = value
			End Set
		End Property


		Private _Schema As String
		''' <see cref="IFunctionInfo.Schema"></see>
		Public Property Schema() As String Implements IFunctionInfo.Schema
			Get
				Return _Schema
			End Get
			Set(ByVal value As String)
				_Schema = value
			End Set
		End Property


		''' <summary>
		''' The parameter list is kept as one string; this class never parses or splits it.
		''' </summary>
		Private _Params As String

		''' <see cref="IFunctionInfo.Params"></see>
		Public Property Params() As String Implements IFunctionInfo.Params
			Get
				Return _Params
			End Get
			Set(ByVal value As String)
				_Params = value
			End Set
		End Property


		Private _ReturnDataTypeFullName As String

		''' <see cref="IFunctionInfo.ReturnDataTypeFullName"></see>
		Public Property ReturnDataTypeFullName() As String Implements IFunctionInfo.ReturnDataTypeFullName
			Get
				Return _ReturnDataTypeFullName
			End Get
			Set(ByVal value As String)
				_ReturnDataTypeFullName = value
			End Set
		End Property


		''' <summary>
		''' Stays 0 until assigned; any value, including a negative one, is stored as given.
		''' </summary>
		Private _ReturnDataTypeColumnSize As Int32
		''' <see cref="IFunctionInfo.ReturnDataTypeColumnSize"></see>
		Public Property ReturnDataTypeColumnSize() As Integer Implements IFunctionInfo.ReturnDataTypeColumnSize
			Get
				Return _ReturnDataTypeColumnSize
			End Get
			Set(ByVal value As Integer)
				_ReturnDataTypeColumnSize = value
			End Set
		End Property


		Private _ReturnDataTypeDecimalPlaces As Int32
		''' <see cref="IFunctionInfo.ReturnDataTypeDecimalPlaces"></see>
		Public Property ReturnDataTypeDecimalPlaces() As Integer Implements IFunctionInfo.ReturnDataTypeDecimalPlaces
			Get
				Return _ReturnDataTypeDecimalPlaces
			End Get
			Set(ByVal value As Integer)
				_ReturnDataTypeDecimalPlaces = value
			End Set
		End Property

		''' <summary>
		''' Holds the SQL text as given; nothing here checks it against Name, Schema or Params.
		''' </summary>
		Private _Sql As String
		''' <see cref="IFunctionInfo.SQL"></see>
		Public Property SQL() As String Implements IFunctionInfo.SQL
			Get
				Return _Sql
			End Get
			Set(ByVal value As String)
				_Sql = value
			End Set
		End Property

		''' <summary>
		''' Free text; no set of allowed languages is enforced here.
		''' </summary>
		Private _Language As String

		''' <see cref="IFunctionInfo.Language"></see>
		Public Property Language() As String Implements IFunctionInfo.Language
			Get
				Return _Language
			End Get
			Set(ByVal value As String)
				_Language = value
			End Set
		End Property

#End Region


	End Class
End Namespace
