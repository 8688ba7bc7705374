' Displays one configured image and lets the user open that file by clicking it. InitializeData
' clears the stored file name and passes the business layer's path to InitPicture, which also runs
' when KarteiBL raises ShowPicture for this control's id. InitPicture loads the file through a
' memory stream, applies the EXIF rotation, swaps in the new image and disposes the old one. It
' then calls InitDirectStart, which stores the path and sets the tooltip and cursor. Pic1Click
' acts on that stored FileName and the Zugriff flag.
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Fehler
Imports CynoDor.Win.Dialogs

Namespace Win.Controls
    Friend Class PictureBox
        Inherits BaseLabeled
        Implements IDeveloperDataControl

        ''' <summary>
        ''' Path last passed to InitDirectStart; an empty value means there is nothing to open or
        ''' reload.
        ''' </summary>
        Private Property FileName As String

        Public Sub New()
            InitializeComponent()
        End Sub

#Region "Implements IDeveloperDataControl"
        Friend Sub New(ByVal ctlInfo As GcfControlInfo,
                        ByVal karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL)
            Try
                InitializeComponent()
                InitializeControl()
            Catch exp As Exception
                Throw New DeveloperException(Me.CtlInfo, exp)
            End Try
        End Sub

        ''' <summary>
        ''' Border settings apply only when a style is set, and a colour equal to
        ''' SystemColors.WindowText counts as unset. The shadow depth is the rounded font size, so a
        ''' 4.4-point font gives depth 4.
        ''' </summary>
        Private Sub InitializeControl()
            If Not String.IsNullOrEmpty(Me.CtlInfo.Style) Then
                Dim fs = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.BorderShadow)
                If fs.ForeColor <> SystemColors.WindowText Then
                    Pic1.BorderShadowColor = fs.ForeColor
                    Pic1.BorderShadowDepth = CByte(fs.Font.Size)
                    Pic1.DrawBorderShadow = True
                End If

                fs = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Border)
                If fs.ForeColor <> SystemColors.WindowText Then
                    Pic1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
                    Pic1.Appearance.BorderColor = fs.ForeColor
                Else
                    Pic1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
                End If

            End If
            Me.Pic1.BackColor = Color.Transparent
            Pic1.ScaleImage = Infragistics.Win.ScaleImage.OnlyWhenNeeded
        End Sub

        ''' <summary>
        ''' Placeholder shown when there is no file: an orange-red 2-pixel frame with both
        ''' diagonals, 10 pixels smaller than the control each way, so a 110×60 control gets a
        ''' 100×50 cross.
        ''' </summary>
        Private Function GetBlankImage() As Image
            Dim bmp As Bitmap = New Bitmap(Me.Width - 10, Me.Height - 10)
            Dim g As Graphics = Graphics.FromImage(bmp)
            Dim p As Pen = New Pen(Color.OrangeRed, 2)
            g.DrawRectangle(p, New Rectangle(0, 0, bmp.Width, bmp.Height))
            g.DrawLine(p, 0, 0, bmp.Width, bmp.Height)
            g.DrawLine(p, 0, bmp.Height, bmp.Width, 0)
            p.Dispose()
            g.Dispose()
            Return bmp
        End Function

        ''' <summary>
        ''' Reacts only to ShowPicture events carrying this control's id. A non-empty path loads
        ''' that file, an empty path reloads the stored FileName, and with neither the blank
        ''' placeholder is shown.
        ''' </summary>
        Private Sub InitPicture(ByVal ctlId As Long, ByVal path As String) Handles KarteiBL.ShowPicture
            If Me.CtlInfo.Id = ctlId Then
                Try
                    Dim img As Image
                    If path <> "" Then
                        Me.FileName = path
                        img = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(path)))
                    Else
                        If Me.FileName <> "" Then
                            img = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(Me.FileName)))
                        Else
                            img = GetBlankImage()
                        End If
                    End If
                    ' The old image is disposed only after the new one is assigned, so the control
                    ' never holds a disposed image.
                    Dim prevImg As Image = TryCast(Me.Pic1.Image, Image)
                    Me.Pic1.Image = ImageHelper.ImageRotateWithExifOrientation(img)
                    If prevImg IsNot Nothing Then prevImg.Dispose()
                    Me.Pic1.Refresh()
                Catch e As Exception
                    Dim oldImg As Image = TryCast(Me.Pic1.Image, Image)
                    Me.Pic1.Image = Nothing
                    If oldImg IsNot Nothing Then oldImg.Dispose()
                Finally
                    ' Runs even when loading fails, after the Catch has cleared the previous image.
                    ' Afterwards FileName equals path, so an empty path leaves nothing to open on click.
                    InitDirectStart(path)
                End Try
            End If
        End Sub

        Private Sub InitDirectStart(ByVal path As String)
            Me.FileName = path
            If String.IsNullOrEmpty(Me.FileName) OrElse Me.CtlInfo.Zugriff Then
                Me.ToolTip1.SetToolTip(Me.Pic1, "")
                Me.Pic1.Cursor = Cursors.Default
                Me.Pic1.Appearance.Cursor = Cursors.Default
            Else
                Me.ToolTip1.SetToolTip(Me.Pic1, Me.FileName)
                Me.Pic1.Cursor = Cursors.Hand
                Me.Pic1.Appearance.Cursor = Cursors.Hand
            End If
        End Sub

        ''' <summary>
        ''' FileName is cleared first so that an empty path from the business layer shows the
        ''' placeholder instead of reloading the previous file; a Nothing path leaves the current
        ''' image untouched.
        ''' </summary>
        Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
            Try
                Me.FileName = ""

                Dim filePath = BL.GetPictureBoxFilePath(Me.CtlInfo)
                If filePath IsNot Nothing Then
                    InitPicture(Me.CtlInfo.Id, filePath)
                End If
            Catch exp As Exception
                Throw New DeveloperException(Me.CtlInfo, exp)
            End Try
        End Sub

        Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
            Me.Pic1.Image = Nothing
        End Sub
#End Region

#Region "Steuerelementeigenschaften"

#End Region

#Region "Befehle"
        ''' <summary>
        ''' Opens the file only under the same condition that gives the hand cursor in
        ''' InitDirectStart; a missing file produces an info message with its path.
        ''' </summary>
        Private Sub Pic1Click(ByVal sender As Object, ByVal e As EventArgs) Handles Pic1.Click
            Try
                If Not String.IsNullOrEmpty(Me.FileName) AndAlso Not Me.CtlInfo.Zugriff Then
                    If IO.File.Exists(Me.FileName) Then
                        Process.Start(Me.FileName)
                    Else
                        Dim strInfoMsg As String = String.Format(CynoDor.Resources.Resources.ERR_0003, _
                            Me.FileName)
                        MessageBox.ShowInfo(strInfoMsg)
                    End If
                End If
            Catch exp As Exception
                Info.Message.Show(exp)
            End Try
        End Sub
#End Region

#Region "IDeveloperDataControl"
#End Region
    End Class
End Namespace
