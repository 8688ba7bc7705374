' One trigger on a table; TriggerType is a Flags enum, so a single trigger may combine Insert,
' Update and Delete.
Option Explicit On
Option Strict On

Namespace Data
    <CLSCompliant(True)>
    Public Interface ITriggerInfo

#Region "Properties"
        Property TableName() As String

        Property SchemaName() As String

        Property TriggerType() As TriggerType

        Property TriggerFunction() As String

        Property TriggerName() As String
#End Region

    End Interface
End Namespace
