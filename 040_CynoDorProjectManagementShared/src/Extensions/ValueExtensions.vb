Imports System.Runtime.CompilerServices
Imports CynoDor.Data

Namespace Extensions
    ''' <summary>
    ''' Helfer, die 040 (und 036) als Erweiterungen aufrufen: Werte nur bei Änderung setzen (der
    ''' Empfänger ist ByRef, eine Eigenschaft wird zurückgeschrieben), DataRow-Werte lesen,
    ''' With-Blöcke abschließen.
    ''' </summary>
    Public Module ValueExtensions

        ''' <summary>Setzt target auf value, wenn beide verschieden sind; True, wenn gesetzt wurde.</summary>
        <Extension()>
        Public Function SetIfNotEqual(Of T)(ByRef target As T, value As T) As Boolean
            If Equals(target, value) Then Return False
            target = value
            Return True
        End Function

        ''' <summary>Wie SetIfNotEqual, lässt target aber bei value = Nothing unverändert.</summary>
        <Extension()>
        Public Function SetIfNotEqualAndNotNull(Of T)(ByRef target As T, value As T) As Boolean
            If value Is Nothing Then Return False
            Return SetIfNotEqual(target, value)
        End Function

        ''' <summary>Das Objekt selbst (Ergebnis eines With New …-Blocks).</summary>
        <Extension()>
        Public Function This(Of T)(item As T) As T
            Return item
        End Function

        ''' <summary>Das erste Element oder defaultValue, wenn die Folge leer ist.</summary>
        <Extension()>
        Public Function FirstOrDefault(Of T)(source As IEnumerable(Of T), defaultValue As T) As T
            For Each item In source
                Return item
            Next
            Return defaultValue
        End Function

        <Extension()>
        Public Function ToGuid(value As String) As Guid
            Return New Guid(value)
        End Function

        <Extension()>
        Public Function ToTitleCase(value As String) As String
            Return Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(value)
        End Function

        <Extension()>
        Public Function GetTrimmedRecValueS(row As DataRow, columnName As String) As String
            Return DataTools.GetTrimmedRecValueS(row, columnName)
        End Function

        <Extension()>
        Public Function GetRecValueI(row As DataRow, columnName As String) As Integer
            Return DataTools.GetRecValueI(row, columnName)
        End Function

        <Extension()>
        Public Function GetRecValueDbl(row As DataRow, columnName As String) As Double
            Return DataTools.GetRecValueDbl(row, columnName)
        End Function

        <Extension()>
        Public Function GetRecValueB(row As DataRow, columnName As String) As Boolean
            Return DataTools.GetRecValueB(row, columnName)
        End Function

        <Extension()>
        Public Sub SetNumericDefaultValues(ds As DataSet)
            DataTools.SetNumericDefaultValues(ds)
        End Sub

    End Module
End Namespace
