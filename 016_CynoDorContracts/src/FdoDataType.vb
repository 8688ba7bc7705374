''' <summary>
''' Data type codes of the FDO metadata table fdo_columns (column fdo_data_type), which
''' CynoDor.Data.SQLite writes for every column it creates and reads back in GetColumns.
''' Only the codes the provider uses are named.
''' </summary>
Public Enum FdoDataType As Integer
    dtBoolean = 0
    dtDateTime = 2
    dtDecimal = 3
    dtI32 = 5
    dtDouble = 6
    dtString = 9
End Enum
