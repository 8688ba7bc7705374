' Lets a form collect relations and export them to an Excel workbook through one exporter created
' on first use, so that exporter's cache of completed connection strings lasts as long as this
' controller. Relations can be loaded through the GIS provider or added to RelationsToExport,
' which is also created lazily and starts empty.
Imports CynoDor.Exporter.Model

Namespace CynoDor.Exporter.Controllers
    Public Class RelationExporterFormController
        Private _myExporter As RelationExporter2Excel
        Private _RelationsToExport As RelationCollection

        Private ReadOnly Property MyExporter As RelationExporter2Excel
            Get
                If _myExporter Is Nothing Then
                    _myExporter = New RelationExporter2Excel
                End If
                Return _myExporter
            End Get
        End Property

        Public ReadOnly Property RelationsToExport As RelationCollection
            Get
                If _RelationsToExport Is Nothing Then
                    _RelationsToExport = New RelationCollection
                End If
                Return _RelationsToExport
            End Get
        End Property

        Public Sub Export2Excel()
            ' Exports whatever the caller has put into RelationsToExport; an empty collection is
            ' still passed on to the exporter.
            Export2Excel(RelationsToExport)
        End Sub

        Public Sub Export2Excel(relations As IEnumerable(Of Relation))
            Dim dataSetToExcel = MyExporter.GetDataSetToExport(relations)
            MyExporter.WriteToXlsx(dataSetToExcel)
        End Sub

        Public Function GetRelationsByGroup() As RelationCollection
            Return GisProvider.GetRelationsByGroup()
        End Function
    End Class
End Namespace
