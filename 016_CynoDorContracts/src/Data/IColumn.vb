Option Explicit On
Option Strict On

Namespace Data
    ''' <summary>
    ''' Interface für die Informationen eines Tabellenfeldes
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IColumn

#Region "Properties"
        ''' <summary>
        ''' Retrieves or sets the name of the column.
        ''' </summary>
        ''' <returns></returns>
        Property Name() As String
        ''' <summary>
        ''' Retrieves or sets the display name of the column.
        ''' </summary>
        ''' <returns></returns>
        Property DisplayName() As String

        ''' <summary>
        ''' Retrieves or sets the sql data type as string of the column
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property DataType() As String

        ''' <summary>
        ''' Retrieves or sets the system.type of the column
        ''' </summary>
        ''' <value></value>
        Property [Type] As Type

        ''' <summary>
        ''' Retrieves or sets the data type length of the column
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property DataTypeLength() As Integer

        ''' <summary>
        ''' Retrieves or sets the decimalplaces of the column
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property DataTypeDecimalplaces() As Integer

        ''' <summary>
        ''' Returns the defaultorder of the column
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property DefaultOrder() As Integer

        ''' <summary>
        ''' Returns if the column is in the primary key
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property IsPrimaryKey() As Boolean

        ''' <summary>
        ''' Retrieves or sets the format of the column
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Format() As String

        ''' <summary>
        ''' Retrieves or sets if the column can be searched
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Searchable() As Boolean
#End Region

#Region "Operations"

        ''' <summary>
        ''' Returns if column as string
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function ToString() As String
        ''' <summary>
        ''' Returns if the column is equal to col
        ''' </summary>
        ''' <param name="col"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Equals(ByVal col As IColumn) As Boolean
        ''' <summary>
        ''' Returns if the column is equal to col
        ''' </summary>
        ''' <param name="col"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Equals(ByVal col As String) As Boolean
        ''' <summary>
        ''' Returns if the column is equal to obj
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Equals(ByVal obj As Object) As Boolean

#End Region
    End Interface
End Namespace
