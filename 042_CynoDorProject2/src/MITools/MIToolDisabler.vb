' Looks in the current user's registry for the MapInfo tools registered under one product,
' application and version, and turns off two specific tools. Each tool subkey is read into a
' RegistryToolEntry. When a tool is set to autoload and its file name matches layouttmplt.mbx or
' mapcad.mbx, its Autoload value is set to 0 and the running GIS is told to terminate that
' application. Any exception ends the whole pass and is written to the debug log.
Imports CynoDor.Gis
Namespace MITools
Public Class MIToolDisabler

    Public Sub New(productname As String, applicationname As String, version As String)
        Me.Productname = productname
        Me.Applicationname = applicationname
        Me.Version = version
    End Sub


    Private Property Productname As String
    Private Property Applicationname As String
    Private Property Version As String

    Public Sub DisableTools()

        ' The path is built from the three constructor values; for example product "P",
        ' application "A" and version "V" give Software\Mapinfo\P\A\V\Tools.
        Dim parentkey As String = String.Format("Software\Mapinfo\{0}\{1}\{2}\Tools", Me.Productname, Me.Applicationname, Me.Version)
        Try
            ' The parent key is opened read-only, and a missing key yields Nothing, so nothing is
            ' changed in that case.
            Using toolkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(parentkey)
            If toolkey IsNot Nothing Then
                Dim keynames As String() = toolkey.GetSubKeyNames
                For Each key In keynames
                    ' Each tool subkey is opened writable (True) so that SetValue below can write
                    ' Autoload.
                    Using toolStub As Microsoft.Win32.RegistryKey = toolkey.OpenSubKey(key, True)
                    ' GetValue returns Object, so each value is converted to the constructor's
                    ' parameter type when passed.
                    Dim tool As New ViewModel.RegistryToolEntry(toolStub.GetValue("Autoload"), toolStub.GetValue("Description"), toolStub.GetValue("Location"), toolStub.GetValue("Owner"), toolStub.GetValue("Title"))
                    If tool.Autoload Then
                        If tool.Filename.IsEqual("layouttmplt.mbx", True) OrElse tool.Filename.IsEqual("mapcad.mbx", True) Then
                            ' The registry is changed first, so the tool stays off at the next
                            ' start even though the running copy is terminated by the following
                            ' call.
                            toolStub.SetValue("Autoload", 0)
                            Info.AppGis.Execute(String.Format("Terminate Application {0}", Info.AppGis.HandleQuotes(tool.Filename)), True)
                        End If
                    End If
                    End Using
                Next
            End If
            End Using
        Catch ex As Exception
            ' An exception stops the loop, and any tools not yet visited are left unchanged.
            Info.Debug.Write(ex)
        End Try
    End Sub
End Class
End Namespace
