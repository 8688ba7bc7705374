' Holds the description of one foreign key relationship: the referenced (primary key) table and
' the referencing (foreign key) table, each with name and schema, the relationship type, and the
' column lists on both sides. All values are plain settable state except the column lists, which
' are created with the instance and filled in place, and the name, which falls back to a generated
' one.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.CLSCompliant

Namespace Data
	''' <summary> Collects all information for a <strong>defined foreign key relationship</strong> in the databank.</summary>
	''' <remarks>This class normally should not be exposed to the API.</remarks>
	Public Class RelationShipInfo
		Implements IRelationShipInfo


#Region "Properties"

#Region "PrimaryKeyTable"

		Private _PrimaryKeyTableName As String

		''' <see cref="IRelationShipInfo.PrimaryKeyTableName"></see>
		Public Property PrimaryKeyTableName() As String Implements IRelationShipInfo.PrimaryKeyTableName
			Get
				Return _PrimaryKeyTableName
			End Get
			Set(ByVal value As String)
				_PrimaryKeyTableName = value
			End Set
		End Property

		Private _PrimaryKeyTableSchema As String

		''' <see cref="IRelationShipInfo.PrimaryKeyTableSchema"></see>
		Public Property PrimaryKeyTableSchema() As String Implements IRelationShipInfo.PrimaryKeyTableSchema
			Get
				Return _PrimaryKeyTableSchema
			End Get
			Set(ByVal value As String)
				_PrimaryKeyTableSchema = value
			End Set
		End Property

#End Region


#Region "ForeignKeyTable"

		Private _ForeignKeyTableName As String

		''' <see cref="IRelationShipInfo.ForeignKeyTableName"></see>
		Public Property ForeignKeyTableName() As String Implements IRelationShipInfo.ForeignKeyTableName
			Get
				Return _ForeignKeyTableName
			End Get
			Set(ByVal value As String)
				_ForeignKeyTableName = value
			End Set
		End Property

		Private _ForeignKeyTableSchema As String

		''' <see cref="IRelationShipInfo.ForeignKeyTableSchema"></see>
		Public Property ForeignKeyTableSchema() As String Implements IRelationShipInfo.ForeignKeyTableSchema
			Get
				Return _ForeignKeyTableSchema
			End Get
			Set(ByVal value As String)
				_ForeignKeyTableSchema = value
			End Set
		End Property

#End Region

		Private _RelationShipType As RelationShipType

		''' <see cref="IRelationShipInfo.RelationShipType"></see>
		Public Property RelationShipType() As RelationShipType Implements IRelationShipInfo.RelationShipType
			Get
				Return _RelationShipType
			End Get
			Set(ByVal value As RelationShipType)
				_RelationShipType = value
			End Set
		End Property


		''' <summary>
		''' Created with the instance and never replaced; callers fill it through the read-only
		''' property, which returns the same list each time.
		''' </summary>
		Private _PrimaryKeyColumns As _
			New Generic.List(Of String)

		''' <see cref="IRelationShipInfo.PrimaryKeyColumns"></see>
		Public ReadOnly Property PrimaryKeyColumns() As Generic.List(Of String) _
		  Implements IRelationShipInfo.PrimaryKeyColumns
			Get
				Return _PrimaryKeyColumns
			End Get
		End Property


		''' <summary>
		''' Same ownership as the primary key list: one list per instance, filled by callers in
		''' place.
		''' </summary>
		Private _ForeignKeyColumns As _
			New Generic.List(Of String)

		''' <see cref="IRelationShipInfo.ForeignKeyColumns"></see>
		Public ReadOnly Property ForeignKeyColumns() As Generic.List(Of String) _
		  Implements IRelationShipInfo.ForeignKeyColumns
			Get
				Return _ForeignKeyColumns
			End Get
		End Property

#End Region


		''' <summary>
		''' Only an explicitly set name is stored here; a null or empty value makes the getter build
		''' a name instead.
		''' </summary>
		Private _relationShipName As String

		''' <see cref="IRelationShipInfo.RelationShipName"></see>
		Public Property RelationShipName As String Implements IRelationShipInfo.RelationShipName
			Get
				If String.IsNullOrEmpty(_relationShipName) Then
					' The generated name joins both table names without schemas, e.g.
					' ForeignKeyTableName Orders and PrimaryKeyTableName Customers give
					' FK_Orders_Customers; the result is not cached, so it follows later table
					' name changes.
					Return String.Format("FK_{0}_{1}", ForeignKeyTableName, PrimaryKeyTableName)
				Else
					Return _relationShipName
				End If
			End Get
			Set(value As String)
				_relationShipName = value
			End Set
		End Property

	End Class
End Namespace
