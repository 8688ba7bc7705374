Option Explicit On
Option Strict On

Namespace Data
    ''' <summary>
    ''' Interface for the infos of a function
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IFunctionInfo

#Region "Properties"
        ''' <summary>
        ''' Retrieves or sets the function name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property Name() As String

        ''' <summary>
        ''' Retrieves or sets the function schema name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property [Schema]() As String

        ''' <summary>
        ''' Retrieves or sets the function params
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
        ''' <returns></returns>
        Property Params() As String

        ''' <summary>
        ''' Retrieves or sets the function return data type full name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property ReturnDataTypeFullName() As String

        ''' <summary>
        ''' Retrieves or sets the function return data type column size
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property ReturnDataTypeColumnSize() As Integer

        ''' <summary>
        ''' Retrieves or sets the function return data type decimal places
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property ReturnDataTypeDecimalPlaces() As Integer

        ''' <summary>
        ''' Retrieves or sets the function sql definition
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property SQL() As String

        ''' <summary>
        ''' Retrieves or sets the function langauge
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property Language() As String

#End Region

    End Interface
End Namespace
