' Maps file names to embedded icon or PNG resources, and loads or reorients bitmaps from disk. The
' public icon and image getters reduce their input to a lowercase extension, or to the fixed keys
' folder or url, and pass it to one private lookup. That lookup folds related extensions into
' shared keys and builds a resource name from the key, a format suffix and a size. If no resource
' has that name, it falls back to the unknown resource. The file-loading and orientation helpers
' work without that lookup.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Configuration
Imports System.Drawing.Bitmap

Public Class ImageHelper

    ''' <summary>
    ''' Large and Size32 share the value 32, so either one selects the 32-pixel resource; Unknown
    ''' adds no size digits to the resource name.
    ''' </summary>
    Public Enum ImageSize
        Unknown = 0
        Small = 16
        Large = 32
        Size32 = 32
    End Enum

    Private Enum ImageType
        Icon
        Image
    End Enum

    Public Shared Function GetFileIcon(ByVal fileName As String) As Icon
        ' The extension is lowercased and stripped of its dot, so "Report.DOC" is looked up as
        ' "doc".
        Return CType(GetFileImage(Path.GetExtension(fileName).ToLower.TrimStart("."c), ImageType.Icon, ImageSize.Unknown), Icon)
    End Function

    Public Shared Function GetDirectoryIcon() As Icon
        Return CType(GetFileImage("folder", ImageType.Icon, ImageSize.Unknown), Icon)
    End Function

    Public Shared Function GetHyperlinkIcon() As Icon
        Return CType(GetFileImage("url", ImageType.Icon, ImageSize.Unknown), Icon)
    End Function

    Public Shared Function GetFileImage(ByVal fileName As String, ByVal size As ImageSize) As Image
        Return CType(GetFileImage(Path.GetExtension(fileName).ToLower.TrimStart("."c), ImageType.Image, size), Image)
    End Function

    Public Shared Function GetDirectoryImage(ByVal size As ImageSize) As Image
        Return CType(GetFileImage("folder", ImageType.Image, size), Image)
    End Function

    Public Shared Function GetHyperlinkImage(ByVal size As ImageSize) As Image
        Return CType(GetFileImage("url", ImageType.Image, size), Image)
    End Function

    ''' <summary>
    ''' Returns Object because icons and PNG images come from the same resource manager; each public
    ''' caller casts the result to the type it asked for.
    ''' </summary>
    Private Shared Function GetFileImage(ByVal ext As String, ByVal type As ImageType, ByVal size As ImageSize) As Object

        ' Extensions listed here share one resource key; any other extension is used as the key
        ' unchanged.
        Select Case ext
            Case "doc", "docx"
                ext = "docx"
            Case "xls", "xlsx", "csv"
                ext = "xlsx"
            Case "mdb", "mde", "accdb", "accde", "gcf"
                ext = "mdb"
            Case "ppt", "pptx"
                ext = "ppt"
            Case "bmp", "tif", "tiff", "pcx", "wmf"
                ext = "bmp"
            Case "png", "jpg", "jpeg", "ecw"
                ext = "img"
            Case "avi", "mpg", "mov", "mpeg"
                ext = "avi"
            Case "txt", "macro"
                ext = "txt"
            Case "mbx"
                ext = "mi"
            Case "msg", "eml"
                ext = "email"
        End Select

        Dim suffix As String = ""
        Select Case type
            Case ImageType.Icon
                suffix = ""
            Case ImageType.Image
                suffix = "_png"
        End Select

        Dim _size As String = ""
        ' Size digits are added only for images; an icon key has one resource whatever size is
        ' passed.
        If suffix <> "" Then
            Select Case size
                Case ImageSize.Small
                    _size = "16"
                Case ImageSize.Large
                    _size = "32"
            End Select
        End If

        ' For example, "a.csv" requested as a Small image gives key "xlsx", suffix "_png" and size
        ' "16", so the name looked up is "xlsx_png16".
        Dim o As Object = CynoDor.Resources.Resources.ResourceManager.GetObject(String.Format("{0}{1}{2}", ext, suffix, _size), CynoDor.Resources.Resources.Culture)
        ' An unmatched key falls back to the unknown resource with the same suffix and size; if
        ' that is missing too, Nothing is returned.
        If o Is Nothing Then
            o = CynoDor.Resources.Resources.ResourceManager.GetObject(String.Format("{0}{1}{2}", "unknown", suffix, _size), CynoDor.Resources.Resources.Culture)
        End If

        Return o
    End Function


    '根据文件名获取图片
    ''' <summary>
    ''' 根据文件名获取图片，返回图片对象
    ''' </summary>
    Public Shared Function GetImageFromFile(ByVal filename As String) As Image
        ' Image.FromStream needs its stream to stay open for the image's lifetime, so the image is
        ' copied into a new Bitmap that stays usable after both Using blocks close the file.
        Using stream As New FileStream(filename, FileMode.Open, FileAccess.Read)
            Using newimage As Image = Image.FromStream(stream)
                Return New Bitmap(newimage)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Dreht bzw. spiegelt das Bild nach seiner EXIF-Orientierung (Property 0x0112), so wie die Kamera
    ''' es aufgenommen hat, und entfernt die Angabe danach. Bilder ohne Angabe bleiben, wie sie sind.
    ''' </summary>
    Public Shared Function ImageRotateWithExifOrientation(ByVal img As Image) As Image
        Const ExifOrientationId As Integer = &H112
        If Array.IndexOf(img.PropertyIdList, ExifOrientationId) < 0 Then Return img

        Dim rotateFlip As RotateFlipType
        ' Orientation values 2 to 8 need a flip or rotation; 1 and any other value return the
        ' image unchanged.
        Select Case BitConverter.ToUInt16(img.GetPropertyItem(ExifOrientationId).Value, 0)
            Case 2 : rotateFlip = RotateFlipType.RotateNoneFlipX
            Case 3 : rotateFlip = RotateFlipType.Rotate180FlipNone
            Case 4 : rotateFlip = RotateFlipType.Rotate180FlipX
            Case 5 : rotateFlip = RotateFlipType.Rotate90FlipX
            Case 6 : rotateFlip = RotateFlipType.Rotate90FlipNone
            Case 7 : rotateFlip = RotateFlipType.Rotate270FlipX
            Case 8 : rotateFlip = RotateFlipType.Rotate270FlipNone
            Case Else : Return img
        End Select
        ' RotateFlip changes the passed image itself, so the caller's object is modified and the
        ' same instance is returned.
        img.RotateFlip(rotateFlip)
        ' Once the tag is removed, a second call finds no tag and does not rotate the image again.
        img.RemovePropertyItem(ExifOrientationId)
        Return img
    End Function

End Class
