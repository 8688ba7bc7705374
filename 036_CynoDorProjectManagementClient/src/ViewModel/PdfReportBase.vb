' Shared helpers for the PDF reports. A subclass opens a document on a free temp file with
' CreatePdfDoc, which attaches PrintPageEvents so every page gets a footer. It then fills
' PdfPTables with the cell factories and header helpers here. All cells are borderless Arial: 10pt
' bold for first-level headers and 8pt for everything else, so tables read as plain text blocks.
' The translate helpers turn stored codes and enums into German labels, while GetUserLicenseString
' and GetNamePath query the data stores to build license text and folder paths.
Imports System.IO
Imports System.Text
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.Tools
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace ViewModel
    Public MustInherit Class PdfReportBase
        Protected Sub New()
        End Sub
        ''' <summary>
        ''' Column count of the report's tables; it is read only when EmptyRowCell is first built,
        ''' to size that cell's span.
        ''' </summary>
        Protected Property TableColumnsCount As Integer
        Private _emptyRowCell As PdfPCell

        ''' <summary>
        ''' Built once on first use, so its column span is whatever TableColumnsCount holds at that
        ''' moment. Set that count before the first spacer row is added. The same cell instance is
        ''' reused in every later table.
        ''' </summary>
        Protected ReadOnly Property EmptyRowCell As PdfPCell
            Get
                If _emptyRowCell Is Nothing Then
                    _emptyRowCell = New PdfPCell
                    _emptyRowCell.Colspan = TableColumnsCount
                    _emptyRowCell.FixedHeight = 10
                    _emptyRowCell.Border = 0
                End If
                Return _emptyRowCell
            End Get
        End Property
        ''' <summary>
        ''' Adds a spacer row spanning TableColumnsCount, then a 10pt bold header cell spanning
        ''' colSpan, so each section starts with 10 points of blank space above its title.
        ''' </summary>
        Protected Sub AddHeader(ByRef pdfPTable As PdfPTable, header As String, colSpan As Integer)
            pdfPTable.AddCell(EmptyRowCell)
            Dim newCell = GetSHader1Cell(header)
            newCell.Colspan = colSpan
            pdfPTable.AddCell(newCell)
        End Sub

        ''' <summary>
        ''' Second-level header: a single blank one-column cell, then an 8pt bold title over 5
        ''' columns with a 0.5pt light-gray underline, so the pair takes 1 + 5 = 6 column slots and
        ''' the title sits one column in.
        ''' </summary>
        Protected Sub AddHeader2(ByRef pdfPTable As PdfPTable, header As String)
            pdfPTable.AddCell(EmptyCell())
            Dim newCell = GetSHader2Cell(header)
            newCell.Colspan = 5
            AddBorderBottom(newCell, System.Drawing.Color.LightGray, 0.5F)
            pdfPTable.AddCell(newCell)
        End Sub

        ''' <summary>
        ''' Border = 0 drops the cell's default box lines; only the bottom edge then gets a color
        ''' and width, so the cell shows just an underline.
        ''' </summary>
        Protected Sub AddBorderBottom(ByRef cell As PdfPCell, color As System.Drawing.Color, thickness As Single)
            cell.Border = 0
            cell.BorderColorBottom = New iTextSharp.text.BaseColor(color)
            cell.BorderWidthBottom = thickness
        End Sub
        ''' <summary>
        ''' Opens an A4 document with 20pt left and right margins and 25pt top and bottom margins,
        ''' writing to tempFileName; FileMode.Create overwrites an existing file.
        ''' </summary>
        Protected Function CreatePdfDoc(tempFileName As String) As Document
            Dim doc As New Document(PageSize.A4, 20, 20, 25, 25)
            Dim writer As PdfWriter

            writer = PdfWriter.GetInstance(doc, New FileStream(tempFileName, FileMode.Create))
            ' The page event is attached before Open so the footer is drawn from the first page
            ' on; the document is returned open, and the caller adds content and closes it to
            ' finish the file.
            writer.PageEvent = New PrintPageEvents()
            doc.Open()
            Return doc
        End Function

        Protected Function Tempfile(name As String) As String
            ' Combines the application temp path with name and asks InOut for a free file name
            ' with the pdf extension.
            Return InOut.GetNextFreeFilename(IO.Path.Combine(Globals.AppInfo.TempPath, name), "pdf", False)
        End Function

        ''' <summary>
        ''' Maps a group permission to its German label; UNKNOWN and any unlisted value both fall
        ''' back to the read label.
        ''' </summary>
        Protected Function TranslateGroupStatus(value As GroupUserState) As String
            Select Case value
                Case GroupUserState.EDIT
                    Return "verändern"
                Case GroupUserState.UNKNOWN
                    Return "lesen"
                Case GroupUserState.Write
                    Return "schreiben"
            End Select
            Return "lesen"
        End Function
        ''' <summary>
        ''' Codes 0 and 1 are the base versions and 2 and 3 their ALKIS variants, matching the +2
        ''' offset in GetUserLicenseString; any other code yields an empty string.
        ''' </summary>
        Protected Function TranslateProjectLicense(val As Integer) As String
            Select Case val
                Case 0
                    Return "Auskunftsversion"
                Case 1
                    Return "Vollversion"
                Case 2
                    Return "Auskunftsversion mit ALKIS"
                Case 3
                    Return "Vollversion mit ALKIS"
                Case Else
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Only codes 0 and 1 have labels; other values give an empty string.
        ''' </summary>
        Protected Function TranslateCityLicense(val As Integer) As String
            Select Case val
                Case 0
                    Return "Arbeitsplatzlizenz"
                Case 1
                    Return "Zugriffslizenz"
                Case Else
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Builds a "Project: ..." part and/or a "City: ..." part from the user's flags and stored
        ''' app data, or a no-license text when neither flag is set.
        ''' </summary>
        Protected Function GetUserLicenseString(ByRef usr As User) As String
            Dim sb As New StringBuilder
            If usr.Project = False AndAlso usr.City = False Then
                sb.Append("Keine Lizenz zugewiesen")
            Else
                If usr.Project Then
                    sb.Append("Project: ")
                    Dim appDataValue = UserAppDataBL.GetUserAppDataValue(usr, UserAppDataKey.UserLicense, ApplicationNameKey.ProjektManagement).ConvertTo(Of Integer)(0)
                    Dim usrRoam As Boolean = UserAppDataBL.GetUserAppDataValue(usr, UserAppDataKey.Roam, ApplicationNameKey.ProjektManagement).ConvertTo(Of Boolean)(False)
                    ' Roaming shifts the project code by 2: a stored 1 with roam set becomes 3,
                    ' which TranslateProjectLicense maps to the full version with ALKIS.
                    If usrRoam Then
                        appDataValue = appDataValue + 2
                    End If

                    ' An unknown code still prints the quotes, around an empty label.
                    sb.Append("'").Append(TranslateProjectLicense(appDataValue)).Append("'")
                End If
                If usr.City Then
                    ' sb is non-empty here only when the project part was written, so the comma
                    ' and line break appear only when both licenses are listed.
                    If sb.Length > 0 Then
                        sb.Append(", " & Environment.NewLine)
                    End If
                    sb.Append("City: ")
                    Dim appDataValue = UserAppDataBL.GetUserAppDataValue(usr, UserAppDataKey.CityUserLicense, ApplicationNameKey.ProjektManagementCity).ConvertTo(Of Integer)(0)
                    sb.Append("'").Append(TranslateCityLicense(appDataValue)).Append("'")
                End If
            End If
            Return sb.ToString()
        End Function
        ''' <summary>
        ''' Gray italic 8pt Arial, borderless, spanning one column.
        ''' </summary>
        Protected Function GetItalicCell(value As String) As PdfPCell
            Dim font = FontFactory.GetFont("Arial", 8, iTextSharp.text.Font.ITALIC, iTextSharp.text.BaseColor.Gray)
            Dim cell As New PdfPCell(New Phrase(value, font))
            cell.Border = 0
            Return cell
        End Function
        ''' <summary>
        ''' Uses the same German macro-type labels as GetStandartCell(MacroTypeEnum); unlisted
        ''' values print the enum name.
        ''' </summary>
        Protected Function GetItalicCell(value As MacroTypeEnum) As PdfPCell
            Dim translated As String = Nothing
            Select Case value
                Case MacroTypeEnum.MENU
                    translated = "Makro"
                Case MacroTypeEnum.CELLSTYLE
                    translated = "Darstellung"
                Case MacroTypeEnum.VIEW
                    translated = "Ansicht"
                Case MacroTypeEnum.TOPIC
                    translated = "Thema"
                Case MacroTypeEnum.WINDOWSET
                    translated = "Fenster-Set"
                Case Else
                    translated = value.ToString
            End Select
            Return GetItalicCell(translated)
        End Function

        ''' <summary>
        ''' Plain 8pt Arial, borderless, spanning colspan columns; the one-argument overloads span
        ''' one column.
        ''' </summary>
        Protected Function GetStandartCell(ByVal value As String, colspan As Integer) As PdfPCell
            Dim font = FontFactory.GetFont("Arial", 8)
            Dim cell As New PdfPCell(New Phrase(value, font))
            cell.Colspan = colspan
            cell.Border = 0
            Return cell
        End Function
        Protected Function GetStandartCell(ByVal value As String) As PdfPCell
            Return GetStandartCell(value, 1)
        End Function
        Protected Function GetStandartCell(ByVal value As MacroTypeEnum) As PdfPCell
            Dim tv = ""
            Select Case value
                Case MacroTypeEnum.MENU
                    tv = "Makro"
                Case MacroTypeEnum.CELLSTYLE
                    tv = "Darstellung"
                Case MacroTypeEnum.VIEW
                    tv = "Ansicht"
                Case MacroTypeEnum.TOPIC
                    tv = "Thema"
                Case MacroTypeEnum.WINDOWSET
                    tv = "Fenster-Set"
                Case Else
                    tv = value.ToString
            End Select

            Return GetStandartCell(tv, 1)
        End Function
        ''' <summary>
        ''' Styles a borderless 10pt bold cell, then returns a new PdfPCell built from it rather
        ''' than the styled instance itself.
        ''' </summary>
        Protected Function GetSHader1Cell(ByVal value As String) As PdfPCell
            Dim font = FontFactory.GetFont("Arial", 10, iTextSharp.text.Font.BOLD)
            Dim cell As New PdfPCell(New Phrase(value, font))
            cell.Border = 0
            Return New PdfPCell(cell)
        End Function
        ''' <summary>
        ''' Same as GetSHader1Cell but 8pt bold; AddHeader2 uses it for second-level titles.
        ''' </summary>
        Protected Function GetSHader2Cell(ByVal value As String) As PdfPCell
            Dim font = FontFactory.GetFont("Arial", 8, iTextSharp.text.Font.BOLD)
            Dim cell As New PdfPCell(New Phrase(value, font))
            cell.Border = 0
            Return New PdfPCell(cell)
        End Function

        ''' <summary>
        ''' Returns the attribute's value, or an empty string when it is missing; xel itself must
        ''' not be Nothing, or the first call throws.
        ''' </summary>
        Protected Function GetAttribute(xel As XElement, attribute As String) As String
            If Not xel.Attribute(attribute) Is Nothing Then
                Return xel.Attribute(attribute).Value
            Else
                Return ""
            End If
        End Function
        Protected Function EmptyCell() As PdfPCell
            Return EmptyCell(1)
        End Function
        ''' <summary>
        ''' Borderless blank cell spanning colspan columns, used as filler to keep row layouts
        ''' aligned.
        ''' </summary>
        Public Function EmptyCell(colspan As Integer) As PdfPCell
            Dim cell As New PdfPCell
            cell.Colspan = colspan
            cell.Border = 0
            Return cell
        End Function
        ''' <summary>
        ''' Builds a slash-separated path by walking parent links upward and re-reading each parent
        ''' through GroupAndFolderBL; for example, C under B under A gives "A/B/C".
        ''' </summary>
        Protected Function GetNamePath(folder As GroupFolder) As String

            ' A Nothing folder yields an empty string, because the loop's first pass finds no
            ' parent and exits.
            Dim resp = If(folder.IsNull, "", folder.Name)
            Dim thisFolder As GroupFolder = Nothing
            Dim groupFolder As GroupFolder = folder
            Dim groupAndFolderBL = New GroupAndFolderBL(ApplicationInfo.GetInfo().ProjektManagementDataStore)
            ' The business object is disposed when the walk ends, even if a lookup throws.
            Using (groupAndFolderBL)
                Do
                    If groupFolder.IsNotNull() AndAlso groupFolder.Parent.IsNotNull() Then
                        ' Only the parent's ID is taken from the link; the name and the next
                        ' parent come from the fresh lookup.
                        thisFolder = groupAndFolderBL.GetGroupFolder(groupFolder.Parent.GroupFolderID)
                        ' A parent the store cannot find ends the walk, leaving the path rooted at
                        ' the last folder that was found.
                        If (thisFolder.IsNotNull) Then
                            resp = String.Format("{0}/{1}", thisFolder.Name, resp)
                            groupFolder = thisFolder
                        End If
                    Else
                        thisFolder = Nothing
                    End If
                Loop While (thisFolder.IsNotNull)

            End Using
            Return resp
        End Function

    End Class
End Namespace
