' Builds a font and text color from one style row. The Style property builds a new
' DeveloperFontStyle on every read, combining GetFont, GetColor and the Label and Editor flags.
' Font settings that are not stored fall back to the system dialog font, and a missing color falls
' back to the window text color.
Imports System.Data
Imports CynoDor.Data
Imports System.Drawing.Text
Namespace Developer
''' <summary>
''' Kapselt den Zugriff auf Style-Konfigurations-Daten
''' </summary>
Public Class GcfStyleInfo : Inherits GcfInfo
    Friend Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub
    Public Structure DeveloperFontStyle
        Public Font As Font
        Public ForeColor As Color
        Public Typ As DeveloperFontStyleType
    End Structure
    Public Enum DeveloperFontStyleType As Byte
        Label = 0
        Editor = 1
        All = 3
    End Enum
    ''' <summary>
    ''' Each read creates a new Font object, which the caller is left holding.
    ''' </summary>
    Public ReadOnly Property Style As DeveloperFontStyle
        Get
            Return GetFontStyle()
        End Get
    End Property

#Region "Style-Generation"
    Private Function GetFontStyle() As DeveloperFontStyle
        Dim developerFontStyle As DeveloperFontStyle

        developerFontStyle.Font = GetFont()

        developerFontStyle.ForeColor = GetColor()
        Dim Label = GetBooleanValue("Label")

        Dim Editor = GetBooleanValue("Editor")
        ' If neither flag is set, Typ keeps the structure's default of 0, which is Label.
        If Label AndAlso Editor Then
            developerFontStyle.Typ = DeveloperFontStyleType.All
        Else
            If Label Then developerFontStyle.Typ = DeveloperFontStyleType.Label
            If Editor Then developerFontStyle.Typ = DeveloperFontStyleType.Editor
        End If

        Return developerFontStyle
    End Function
    Private Function GetFont() As Font
        ' SystemFonts.DialogFont returns a new Font. Its family, size and style are copied first,
        ' and it is disposed in the Finally block.
        Dim font As Font = SystemFonts.DialogFont
        Dim fontStyle As Byte = font.Style
        ' CByte rounds the point size to a whole number, so 8.25 becomes 8.
        Dim fontSize As Byte = CByte(font.Size)
        Dim fontFamily As FontFamily = font.FontFamily

        If Not _row.IsNull("FontFamily") Then
            Dim fontFamilyName = DataTools.GetTrimmedRecValueS(_row, "FontFamily")
            fontFamily = New FontFamily(fontFamilyName)
        End If
        If Not _row.IsNull("FontSize") Then
            fontSize = GetByteValue("FontSize")
            ' A stored size of 0 falls back to the dialog font's size.
            If fontSize = 0 Then fontSize = CByte(font.Size)
        End If
        ' The values 1, 2 and 4 match the Bold, Italic and Underline bits of FontStyle.
        If GetBooleanValue("FontBold") Then fontStyle += 1
        If GetBooleanValue("FontItalic") Then fontStyle += 2
        If GetBooleanValue("FontUnderline") Then fontStyle += 4
        Try
            Return New Font(fontFamily, fontSize, CType(fontStyle, FontStyle), GraphicsUnit.Point)
        Finally
            font.Dispose()
        End Try
    End Function

    Private Function GetColor() As Color
        ' Only when all three components are empty is the system text color used. Otherwise an
        ' empty component reads as 0, so a row with only ColorRed 255 gives pure red.
        If _row.IsNull("ColorRed") AndAlso _row.IsNull("ColorGreen") AndAlso _row.IsNull("ColorBlue") Then _
            Return SystemColors.WindowText
        Dim clr As Color
        Dim colorRed = CInt(GetLongValue("ColorRed"))
        Dim colorGreen = CInt(GetLongValue("ColorGreen"))
        Dim colorBlue = CInt(GetLongValue("ColorBlue"))
        ' Color.FromArgb throws an ArgumentException for a component outside 0–255.
        clr = Color.FromArgb(colorRed, colorGreen, colorBlue)
        Return clr
    End Function

#End Region

End Class
End Namespace
