Imports System.Runtime.CompilerServices

Public Module ObjectExtensions

    ''' <summary>
    ''' Generic so any reference can be tested; a non-nullable value type always gives False.
    ''' </summary>
    <Extension()>
    Public Function IsNull(Of T)(o As T) As Boolean
        Return o Is Nothing
    End Function

    ''' <summary>
    ''' Sets target to value when they differ; True when target changed.
    ''' </summary>
    <Extension()>
    Public Function SetIfNotEqual(Of T)(ByRef target As T, value As T) As Boolean
        If Object.Equals(target, value) Then Return False
        target = value
        Return True
    End Function

    ''' <summary>
    ''' As SetIfNotEqual, but Nothing never replaces a value.
    ''' </summary>
    <Extension()>
    Public Function SetIfNotEqualAndNotNull(Of T)(ByRef target As T, value As T) As Boolean
        If value Is Nothing Then Return False
        Return SetIfNotEqual(target, value)
    End Function

End Module
