Option Explicit On
Option Strict On

Namespace Data
    ''' <summary>
    ''' Interface for the infos of a table column
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IColumnInfo

#Region "Properties"
        ''' <summary>
        ''' Retrieves or sets the column name
        ''' </summary>
        ''' <value></value>
        Property ColumnName() As String

        ''' <summary>
        ''' Retrieves or sets the full data type name
        ''' </summary>
        ''' <value></value>
        Property DataTypeFullName() As String

        ''' <summary>
        ''' Retrieves or sets the column size
        ''' </summary>
        ''' <value></value>
        Property ColumnSize() As Integer

        ''' <summary>
        ''' Retrieves or sets the default value
        ''' </summary>
        ''' <value></value>
        Property DefaultValue() As String

        ''' <summary>
        ''' Retrieves or sets if the column allows <c>DBNull</c>
        ''' </summary>
        ''' <value></value>
        Property AllowNull() As Boolean

        ''' <summary>
        ''' Retrieves or sets if the column value is created automatically
        ''' </summary>
        ''' <value></value>
        Property AutoValue() As Boolean

        ''' <summary>
        ''' Retrieves or sets the column decimal places
        ''' </summary>
        ''' <value></value>
        Property ColumnDecimalPlaces() As Integer

        ''' <summary>
        ''' Retrieves or sets the column position
        ''' </summary>
        ''' <value></value>
        Property [Position]() As Integer
#End Region

#Region "Operations"
        ''' <summary>
        ''' Compares this object against another object for equality
        ''' </summary>
        ''' <param name="other">The other <see cref="IColumnInfo"/></param>
        ''' <returns>A <see cref="Boolean"/> indicating whether or not the two objects are equal</returns>
        Function [Equals](other As IColumnInfo) As Boolean


        ''' <summary>
        ''' Compares this object against another object for equality
        ''' </summary>
        ''' <param name="other">The other <see cref="IColumnInfo"/></param>
        ''' <param name="ignoreNullable">Ignore nullability</param>
        ''' <returns>A <see cref="Boolean"/> indicating whether or not the two objects are equal</returns>
        Function [Equals](other As IColumnInfo, ignoreNullable As Boolean) As Boolean

        ''' <summary>
        ''' Compares two objects for equality
        ''' </summary>
        ''' <param name="x">The x object</param>
        ''' <param name="y">The y object</param>
        ''' <param name="ignoreNullable">Ignore nullability</param>
        ''' <returns>A <see cref="Boolean"/> indicating whether or not the two objects are equal</returns>
        Function [Equals](x As IColumnInfo, y As IColumnInfo, ignoreNullable As Boolean) As Boolean
#End Region
    End Interface
End Namespace
