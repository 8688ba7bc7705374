' Draws a footer on each finished page, with the current date on the left and the page number on
' the right, both under a top rule.
Imports System.Globalization
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace ViewModel
    Public Class PrintPageEvents
        Inherits PdfPageEventHelper

        Public Overrides Sub OnEndPage(writer As PdfWriter, document As Document)
            MyBase.OnEndPage(writer, document)
            Dim footer As iTextSharp.text.Rectangle = document.PageSize

            Dim dt = DateTime.Now
            Dim date_ = dt.ToString("d", New CultureInfo("de-DE"))
            Dim font As New Paragraph(date_, FontFactory.GetFont("Arial", 8))
            Dim footer2 As New Paragraph("Seite " & writer.PageNumber, FontFactory.GetFont("Arial", 8))

            Dim pdft As New PdfPTable(2)
            ' A4 is 595pt wide, so the footer is 585 - 20 = 565pt wide, starting at x = 20.
            pdft.TotalWidth = document.PageSize.GetRight(10) - footer.GetLeft(20)
            Dim pdfc As New PdfPCell(font)
            ' In iText, border 1 is the top border and alignment 2 is right-aligned.
            pdfc.Border = 1
            Dim pdfc2 As New PdfPCell(footer2)
            pdfc2.Border = 1
            pdfc2.HorizontalAlignment = 2
            pdft.AddCell(pdfc)
            pdft.AddCell(pdfc2)
            ' Rows 0 to -1 means all rows; they are written 20pt above the page bottom on the
            ' direct content, below the 25pt bottom margin.
            pdft.WriteSelectedRows(0, -1, footer.GetLeft(20), footer.GetBottom(20), writer.DirectContent)
        End Sub
    End Class

End Namespace
