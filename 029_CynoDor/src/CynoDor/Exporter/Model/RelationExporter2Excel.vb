' Writes every table of the DataSet into one workbook through XlsxExporter, then opens the
' resulting file.
Imports CynoDor.Shared.Tools
Imports System.Linq
Imports CynoDor.Shared.Tools.Xlsx


Namespace CynoDor.Exporter.Model
    Public Class RelationExporter2Excel
        Inherits RelationExporter

        Public Sub WriteToXlsx(ds As DataSet)
            Dim exporter = New XlsxExporter
            exporter.Add(ds.Tables.OfType(Of DataTable), True, False)
            exporter.OpenFile()
        End Sub

    End Class
End Namespace
