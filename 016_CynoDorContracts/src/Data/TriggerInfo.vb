' Describes a table trigger by table, schema, trigger type flags and trigger function text. Its
' name is either set explicitly or built once from the table name and type flags, then kept for
' later reads.
Option Strict On
Option Explicit On
Option Infer Off




Namespace Data
	''' <summary> Defines a <strong>trigger</strong>. </summary>
	''' <remarks>This class normally should not be exposed to the API.</remarks>
	Public Class TriggerInfo
		Implements ITriggerInfo


#Region "Properties"

#Region "TableName"

		Private _TableName As String

		''' <see cref="ITriggerInfo.TableName"></see>
		Public Property TableName() As String Implements ITriggerInfo.TableName
			Get
				Return _TableName
			End Get
			Set(ByVal value As String)
				_TableName = value
			End Set
		End Property

#End Region

#Region "SchemaName"

		Private _SchemaName As String

		''' <see cref="ITriggerInfo.SchemaName"></see>
		Public Property SchemaName() As String Implements ITriggerInfo.SchemaName
			Get
				Return _SchemaName
			End Get
			Set(ByVal value As String)
				_SchemaName = value
			End Set
		End Property

#End Region


#Region "TriggerType"

		Private _TriggerType As TriggerType

		''' <see cref="ITriggerInfo.TriggerType"></see>
		Public Property TriggerType() As TriggerType Implements ITriggerInfo.TriggerType
			Get
				Return _TriggerType
			End Get
			Set(ByVal value As TriggerType)
				_TriggerType = value
			End Set
		End Property

#End Region


#Region "TriggerFunction"

		Private _TriggerFunction As String

		''' <see cref="ITriggerInfo.TriggerFunction"></see>
		Public Property TriggerFunction() As String Implements ITriggerInfo.TriggerFunction
			Get
				Return _TriggerFunction
			End Get
			Set(ByVal value As String)
				_TriggerFunction = value
			End Set
		End Property

#End Region

		Private _triggerName As String
		''' <see cref="ITriggerInfo.TriggerName"></see>
		Public Property TriggerName As String Implements ITriggerInfo.TriggerName
			Get
				' The generated name is cached in the field on first read, so TableName or
				' TriggerType changed afterwards no longer affect it; setting Nothing makes the
				' next read rebuild it.
				If _triggerName Is Nothing Then
					_triggerName = TableName.ToUpper()
					' TriggerType is tested as bit flags, each present flag adding its suffix in
					' the fixed order insert, update, delete; e.g. table orders with Insert and
					' Update gives ORDERS_INSERT_UPDATE_TRIGGER.
					If (TriggerType And TriggerType.Insert) = TriggerType.Insert Then
						_triggerName &= "_INSERT"
					End If
					If (TriggerType And TriggerType.Update) = TriggerType.Update Then
						_triggerName &= "_UPDATE"
					End If
					If (TriggerType And TriggerType.Delete) = TriggerType.Delete Then
						_triggerName &= "_DELETE"
					End If
					' The suffix is added even when no flag matched, giving e.g. ORDERS_TRIGGER.
					_triggerName &= "_TRIGGER"
				End If
				Return _triggerName
			End Get
			Set(value As String)
				_triggerName = value
			End Set
		End Property

#End Region


	End Class
End Namespace
