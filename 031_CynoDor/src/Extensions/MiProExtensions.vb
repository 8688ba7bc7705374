' Writes text, or the contents of a DataTable, to MapInfo Pro's output by running MapBasic print
' commands. The table overload reuses the text overload for every line it prints.
Imports System.Runtime.CompilerServices
Imports MapInfo.Types

Namespace Global.CynoDor.Extensions
Public Module MiProExtensions

    <Extension>
    Public Sub Print(pro As IMapInfoPro, msg As String)
        If String.IsNullOrEmpty(msg) Then Exit Sub
        ' Before it is embedded in the command, the message is passed through Quote with
        ' double-quote arguments.
        pro.RunMapBasicCommand($"print {msg.Quote("""", """")}", False)
    End Sub

    ''' <summary>
    ''' Prints a header of column names joined by "|", then one line per row, then the row count.
    ''' For example, columns A and B with one row (1, x) print "A|B", "1|x" and a count of 1. A
    ''' table with no columns yields an empty header, which the text overload skips.
    ''' </summary>
    <Extension>
    Public Sub Print(pro As IMapInfoPro, dt As DataTable)
        If dt Is Nothing Then Exit Sub

        Dim columnNames As List(Of String) = New List(Of String)

        For Each column As DataColumn In dt.Columns
            columnNames.Add(column.ColumnName)
        Next

        Print(pro, String.Join("|", columnNames))

        For Each row As DataRow In dt.Rows
            Dim values As List(Of String) = New List(Of String)

            For Each column As DataColumn In dt.Columns
                values.Add(row(column).ToString)
            Next

            Print(pro, String.Join("|", values))
        Next

        Print(pro, $"Datatable table record count: {dt.Rows.Count}")
    End Sub

End Module
End Namespace
