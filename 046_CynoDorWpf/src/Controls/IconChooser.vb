Imports System.Runtime.InteropServices

Namespace Controls
''' <summary>
''' Reads bitmap resources (RT_BITMAP) of a DLL or EXE for the icon chooser.
''' </summary>
Public Class IconChooser

    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function LoadLibraryEx(ByVal lpFileName As String, ByVal hFile As IntPtr, ByVal dwFlags As UInteger) As IntPtr
    End Function

    <DllImport("kernel32.dll")>
    Private Shared Function FreeLibrary(ByVal hModule As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Private Shared Function LoadImage(ByVal hInst As IntPtr, ByVal name As IntPtr, ByVal type As UInteger, ByVal cx As Integer, ByVal cy As Integer, ByVal fuLoad As UInteger) As IntPtr
    End Function

    <DllImport("gdi32.dll")>
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Bitmap resource iconID of fileName, or Nothing if the file has none or it is wider than
    ''' iconMaxWidth.
    ''' </summary>
    Public Shared Function GetResourceBitmap(ByVal fileName As String, ByVal iconID As Integer, ByVal iconMaxWidth As Integer) As System.Drawing.Bitmap
        ' 2 = LOAD_LIBRARY_AS_DATAFILE; image type 0 = IMAGE_BITMAP, load flag &H2000 = LR_CREATEDIBSECTION
        Dim hModule As IntPtr = LoadLibraryEx(fileName, IntPtr.Zero, 2)
        If hModule = IntPtr.Zero Then Return Nothing
        Try
            Dim hBitmap As IntPtr = LoadImage(hModule, New IntPtr(iconID), 0, 0, 0, &H2000)
            If hBitmap = IntPtr.Zero Then Return Nothing
            Try
                Dim bmp As System.Drawing.Bitmap = System.Drawing.Image.FromHbitmap(hBitmap)
                If iconMaxWidth > 0 AndAlso bmp.Width > iconMaxWidth Then
                    bmp.Dispose()
                    Return Nothing
                End If
                Return bmp
            Finally
                DeleteObject(hBitmap)
            End Try
        Finally
            FreeLibrary(hModule)
        End Try
    End Function

End Class
End Namespace
