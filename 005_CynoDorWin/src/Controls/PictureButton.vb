' Maps a fixed set of symbolic image names onto bundled resource images for a picture button.
' Callers pick an image by assigning a PicIndex value to StandardImage, which swaps the button's
' appearance image. Alias members share numbers with existing members and therefore show the same
' image.
Namespace Controls

    Partial Public Class PictureButton

        ''' <summary>
        ''' Members are numbered without gaps from 0 (Add) to 36 (Word), with None at -1. A new
        ''' member needs its own Case below, or it falls into Case Else and clears the image.
        ''' </summary>
        Public Enum PicIndex As Integer
            ''' <summary>
            ''' None is the explicit way to remove the image and gives the same result as any
            ''' unmapped number.
            ''' </summary>
            None = -1
            Add = 0
            Edit = 1
            Delete = 2
            Up = 3
            Down = 4
            DropDown = 5
            Help = 6
            Kartei = 7
            Print = 8
            Report = 9
            RunFile = 10
            Tables = 11
            Video = 12
            ZoomIn = 13
            ZoomOut = 14
            ShowInMap = 15
            GotoStart = 16
            GotoPrev = 17
            GotoNext = 18
            GotoEnd = 19
            CynoDor = 20
            Excel = 21
            Save = 22
            Historie = 23
            Layer = 24
            Group = 25
            Search = 26
            Adress = 27
            Document = 28
            ShowDocument = 29
            Info = 30
            Directory = 31
            User = 32
            UserGroup = 33
            Copy = 34
            Pdf = 35
            Word = 36
            ' names the record card (025/027) uses for its buttons
            E16x16Kalander = DropDown
            Link = Kartei
            LittleBook = Directory
            PicAdlgkarteien = Kartei
        End Enum

        ''' <summary>
        ''' Write-only: the chosen value is not stored and only Appearance.Image changes, so the
        ''' current choice cannot be read back, and setting the same value again simply reassigns
        ''' the image.
        ''' </summary>
        Public WriteOnly Property StandardImage() As PicIndex
            Set(ByVal value As PicIndex)
                ' Select Case compares the underlying integers, so matching does not depend on the
                ' order of the cases. Historie (23) is listed after Layer and Group and still
                ' matches.
                Select Case value
                    Case PicIndex.None
                        Appearance.Image = Nothing
                    Case PicIndex.Add
                        ' Each case assigns a property of the shared resource class directly, and
                        ' no image is cached in this control.
                        Appearance.Image = CynoDor.Resources.Resources.Add1
                    Case PicIndex.Edit
                        Appearance.Image = CynoDor.Resources.Resources.edit
                    Case PicIndex.Delete
                        Appearance.Image = CynoDor.Resources.Resources.delete
                    Case PicIndex.Up
                        Appearance.Image = CynoDor.Resources.Resources.up
                    Case PicIndex.Down
                        Appearance.Image = CynoDor.Resources.Resources.down
                    ' Also reached for E16x16Kalander, value 5.
                    Case PicIndex.DropDown
                        Appearance.Image = CynoDor.Resources.Resources.DropDown
                    Case PicIndex.Help
                        Appearance.Image = CynoDor.Resources.Resources.help
                    ' Also reached for the Link and PicAdlgkarteien aliases, both value 7.
                    Case PicIndex.Kartei
                        Appearance.Image = CynoDor.Resources.Resources.Kartei
                    Case PicIndex.Print
                        Appearance.Image = CynoDor.Resources.Resources.Print
                    Case PicIndex.Report
                        Appearance.Image = CynoDor.Resources.Resources.Report1
                    Case PicIndex.RunFile
                        Appearance.Image = CynoDor.Resources.Resources.RunFile
                    Case PicIndex.Tables
                        Appearance.Image = CynoDor.Resources.Resources.table
                    Case PicIndex.Video
                        Appearance.Image = CynoDor.Resources.Resources.Video
                    Case PicIndex.ZoomIn
                        Appearance.Image = CynoDor.Resources.Resources.ZoomIn
                    Case PicIndex.ZoomOut
                        Appearance.Image = CynoDor.Resources.Resources.ZoomOut
                    Case PicIndex.ShowInMap
                        Appearance.Image = CynoDor.Resources.Resources.ShowInMap
                    ' The four navigation members, 16 to 19, map in that order to the first,
                    ' previous, next and last result-set images.
                    Case PicIndex.GotoStart
                        Appearance.Image = CynoDor.Resources.Resources.resultset_first
                    Case PicIndex.GotoPrev
                        Appearance.Image = CynoDor.Resources.Resources.resultset_previous
                    Case PicIndex.GotoNext
                        Appearance.Image = CynoDor.Resources.Resources.resultset_next
                    Case PicIndex.GotoEnd
                        Appearance.Image = CynoDor.Resources.Resources.resultset_last
                    Case PicIndex.CynoDor
                        Appearance.Image = CynoDor.Resources.Resources.CynoDor_Logo
                    Case PicIndex.Excel
                        Appearance.Image = CynoDor.Resources.Resources.xlsx_png16
                    Case PicIndex.Save
                        Appearance.Image = CynoDor.Resources.Resources.save
                    Case PicIndex.Layer
                        Appearance.Image = CynoDor.Resources.Resources.layer
                    Case PicIndex.Group
                        Appearance.Image = CynoDor.Resources.Resources.layergroup
                    Case PicIndex.Historie
                        Appearance.Image = CynoDor.Resources.Resources.CynoDor_History
                    Case PicIndex.Search
                        Appearance.Image = CynoDor.Resources.Resources.Search
                    Case PicIndex.Adress
                        Appearance.Image = CynoDor.Resources.Resources.Adress
                    Case PicIndex.Document
                        Appearance.Image = CynoDor.Resources.Resources.Document
                    Case PicIndex.ShowDocument
                        Appearance.Image = CynoDor.Resources.Resources.ShowDocument
                    Case PicIndex.Info
                        Appearance.Image = CynoDor.Resources.Resources.info
                    ' Also reached for LittleBook, value 31.
                    Case PicIndex.Directory
                        Appearance.Image = CynoDor.Resources.Resources.CynoDor_OpenDirectory
                    Case PicIndex.User
                        Appearance.Image = CynoDor.Resources.Resources.CynoDor_User
                    Case PicIndex.UserGroup
                        Appearance.Image = CynoDor.Resources.Resources.CynoDor_Usergroup
                    Case PicIndex.Copy
                        Appearance.Image = CynoDor.Resources.Resources.copy
                    Case PicIndex.Pdf
                        Appearance.Image = CynoDor.Resources.Resources.pdf_png16
                    Case PicIndex.Word
                        Appearance.Image = CynoDor.Resources.Resources.docx_png16
                    ' Any integer outside -1 to 36 that is converted to PicIndex lands here and
                    ' clears the image, just as None does.
                    Case Else
                        Appearance.Image = Nothing
                End Select
            End Set
        End Property

    End Class

End Namespace
