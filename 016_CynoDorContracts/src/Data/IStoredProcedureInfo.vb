Option Explicit On
Option Strict On

Namespace Data
    ''' <summary>
    ''' Interface for the data of an storedProcedure
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IStoredProcedureInfo

#Region "Properties"
        ''' <summary>
        ''' Retrieves or sets the StoredProcedure name
        ''' </summary>
        ''' <value></value>
        Property Name() As String

        ''' <summary>
        ''' Retrieves or sets the StoredProcedure schema name
        ''' </summary>
        ''' <value></value>
        Property [Schema]() As String

        ''' <summary>
        ''' Retrieves or sets the StoredProcedure params
        ''' <list type="bullet">
        ''' <item>
        ''' <term><c>dataTypeFullName</c></term> <description>The DataType full name</description>
        ''' </item>
        ''' <item>
        ''' <term><c>dataTypeColumnSize</c></term> <description>The ColumnSize</description>
        ''' </item>
        ''' <item>
        ''' <term><c>dataTypeColumnSize</c></term> <description>The DecimalPlaces</description>
        ''' </item>
        ''' </list>
        ''' </summary>
        ''' <value></value>
        Property Params() As String

        ''' <summary>
        ''' Retrieves or sets the StoredProcedure sql definition
        ''' </summary>
        ''' <value></value>
        Property Sql() As String

#End Region

    End Interface
End Namespace
