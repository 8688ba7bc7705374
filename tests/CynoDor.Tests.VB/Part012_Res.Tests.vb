Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Public Class Part012_ResTests

    <Theory>
    <InlineData("DLG_0001", Nothing, "Bitte wählen Sie mind. einen Eintrag aus!")>
    <InlineData("ERR_0003", "a.txt", "Die Datei a.txt wurde nicht gefunden.")>
    <InlineData("DLG_0236", "x", "Die Tabelle {0} wird durch die Tabelle {2} ersetzt.{1}Fortfahren?")>
    <InlineData("KEIN_TEXT", Nothing, "KEIN_TEXT: NoTextFound!")>
    Public Sub GetResStr_ReadsTextFormatsArgsAndNamesMissingKeys(name As String, arg0 As String, expected As String)
        ' DLG_0236 needs three arguments: with one given, the unformatted text comes back.
        Dim text = If(arg0 Is Nothing, Resource.GetResStr(name), Resource.GetResStr(name, arg0))
        Assert.Equal(expected, text)
    End Sub

    <Fact>
    Public Sub ImageHelper_PicksImageAndIconByExtensionWithFallback()
        Assert.IsType(Of Bitmap)(ImageHelper.GetFileImage("C:\Daten\Bericht.doc", ImageHelper.ImageSize.Size32))
        ' "zzz" has no image of its own: the "unknown" image of the same size is taken.
        Assert.NotNull(ImageHelper.GetFileImage("a.zzz", ImageHelper.ImageSize.Small))
        ' Without a size no image key exists, not even the fallback's.
        Assert.Null(ImageHelper.GetFileImage("a.doc", ImageHelper.ImageSize.Unknown))
        Assert.IsType(Of Icon)(ImageHelper.GetFileIcon("a.zzz"))
        Assert.IsType(Of Icon)(ImageHelper.GetDirectoryIcon())
        Assert.NotNull(ImageHelper.GetHyperlinkImage(ImageHelper.ImageSize.Large))
    End Sub

    <Fact>
    Public Sub Resource_StreamIconAndExtract()
        Assert.Equal(16, Resource.GetResourceIcon("CynoDor.Hyperlink.ico").Width)
        Dim target = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ico")
        Try
            Assert.True(Resource.ExtractResource("CynoDor.ico", target))
            Assert.Equal(Resource.GetResourceStream("CynoDor.ico").Length, New FileInfo(target).Length)
        Finally
            File.Delete(target)
        End Try
        Assert.Throws(Of InvalidOperationException)(Function() Resource.GetResourceStream("fehlt.ico"))
    End Sub

    <Fact>
    Public Sub ImageRotateWithExifOrientation_TurnsByOrientationAndDropsIt()
        Dim jpg As New MemoryStream()
        Using bmp As New Bitmap(16, 8)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.Red)
                g.FillRectangle(Brushes.Blue, 8, 0, 8, 8)
            End Using
            bmp.Save(jpg, ImageFormat.Jpeg)
        End Using
        ' An Exif segment (APP1) after the JPEG start: one IFD entry, orientation (0x0112) = 6.
        Dim exif As Byte() = {&HFF, &HE1, 0, 34, &H45, &H78, &H69, &H66, 0, 0, &H49, &H49, &H2A, 0, 8, 0, 0, 0,
                              1, 0, &H12, &H1, 3, 0, 1, 0, 0, 0, 6, 0, 0, 0, 0, 0, 0, 0}
        Dim bytes = jpg.ToArray()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".jpg")
        IO.File.WriteAllBytes(file, bytes.Take(2).Concat(exif).Concat(bytes.Skip(2)).ToArray())
        Try
            ' The callers load the picture with Image.FromFile, as here.
            Using img = CType(ImageHelper.ImageRotateWithExifOrientation(Image.FromFile(file)), Bitmap)
                ' 6 = taken turned 90 degrees: the wide picture stands upright, its left half on top.
                Assert.Equal(New Size(8, 16), img.Size)
                Assert.True(img.GetPixel(4, 12).B > 128 AndAlso img.GetPixel(4, 3).R > 128)
                Assert.DoesNotContain(&H112, img.PropertyIdList)
                ' Without the property the image stays as it is.
                Assert.Equal(New Size(8, 16), ImageHelper.ImageRotateWithExifOrientation(img).Size)
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub GetImageFromFile_ImageStaysUsable()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Try
            Using bmp As New Bitmap(3, 2)
                bmp.Save(file, ImageFormat.Png)
            End Using
            Dim img = ImageHelper.GetImageFromFile(file)
            Using copy As New Bitmap(img), ms As New MemoryStream()
                img.Save(ms, ImageFormat.Png)
                Assert.Equal(New Size(3, 2), copy.Size)
            End Using
            ' A file that is no image is not left open.
            IO.File.WriteAllText(file, "kein Bild")
            Assert.ThrowsAny(Of ArgumentException)(Sub() ImageHelper.GetImageFromFile(file))
            Using New FileStream(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
