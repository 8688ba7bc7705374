Namespace Global.CynoDor
    ''' <summary>
    ''' Keeps the last position and size of a card window in the user's INI file (section = application name, keys =
    ''' the window's key plus Left/Top/Width/Height).
    ''' </summary>
    Friend Module DialogHelper

        Friend Sub SetDialogToLastPosition(dlg As Form, appName As String, key As String)
            Dim ini = ApplicationInfoDev.GetInfo.Ini
            Dim width = ini.GetInteger(appName, key & "Width", 0)
            Dim height = ini.GetInteger(appName, key & "Height", 0)
            If width <= 0 OrElse height <= 0 Then Return
            Dim bounds As New Rectangle(ini.GetInteger(appName, key & "Left", dlg.Left), ini.GetInteger(appName, key & "Top", dlg.Top), width, height)
            ' A position outside every screen (e.g. a screen since removed) is not restored.
            If Not Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(bounds)) Then Return
            dlg.StartPosition = FormStartPosition.Manual
            dlg.Location = bounds.Location
            If dlg.FormBorderStyle = FormBorderStyle.Sizable OrElse dlg.FormBorderStyle = FormBorderStyle.SizableToolWindow Then dlg.Size = bounds.Size
        End Sub

        Friend Sub SaveLastPosition(dlg As Form, appName As String, key As String)
            If dlg.WindowState <> FormWindowState.Normal Then Return
            Dim ini = ApplicationInfoDev.GetInfo.Ini
            ini.WriteInteger(appName, key & "Left", dlg.Left)
            ini.WriteInteger(appName, key & "Top", dlg.Top)
            ini.WriteInteger(appName, key & "Width", dlg.Width)
            ini.WriteInteger(appName, key & "Height", dlg.Height)
        End Sub

    End Module
End Namespace
