''' <summary>
''' Message kinds; None, Warning and Information have no explicit values, so they take 3, 4 and 5
''' after Error.
''' </summary>
Public Enum ExceptionTypeEnums
    Normal = 0
    Success = 1
    [Error] = 2
    ' Names 036 (CynoDor.Management) uses.
    None
    Warning
    Information
End Enum
