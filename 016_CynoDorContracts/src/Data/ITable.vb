' Names one table or view by name and schema; TableType and TableTypeDescription are read-only,
' unlike TableTypeName.
Option Explicit On
Option Strict On

Namespace Data
    <CLSCompliant(True)>
    Public Interface ITable

#Region "Properties"
        Property Name() As String

        Property [Schema]() As String

        Property TableTypeName() As String

        ReadOnly Property TableType() As DbTableType

        ReadOnly Property TableTypeDescription() As String
#End Region

    End Interface
End Namespace
