' Shows an image file that belongs to one form control, loaded when the control's data is
' initialized or when KarteiBL raises ShowPicture for this control's Id. InitPicture loads the
' file, falls back to a previously loaded file or a red placeholder, and hands the image to
' SetPicture, which disposes the image it replaces. The remembered FileName is shared with the
' click handler: clicking opens that file with the shell unless it is empty or CtlInfo.Zugriff is
' set. Border, shadow and scaling are set once, at construction, from the control's style.
Imports Infragistics.Win
Imports System.Drawing.Drawing2D
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinEditors

Namespace Controls

    Friend Class PictureBox
        Inherits BaseLabeled
        Implements IDeveloperDataControl

        Private _FileName As String
        Private Property FileName() As String
            Get
                Return _FileName
            End Get
            Set(ByVal value As String)
                Me._FileName = value
            End Set
        End Property

        Public Sub New()
            InitializeComponent()
        End Sub

#Region " ctor "

        Friend Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL)
            Try
                ' Call required by the Windows Form Designer.
                InitializeComponent()

                InitializeControl()

            Catch ex As Exception
                ' Any failure while building the control is rethrown wrapped with CtlInfo, so the
                ' caller can tell which control failed.
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
        End Sub

        Private Sub InitializeControl()
            ' Border
            If Not String.IsNullOrEmpty(Me.CtlInfo.Style) Then
                ' Mit Schatten
                Dim FontStyleSelected As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Select)
                ' The shadow is only drawn when the Select style colour differs from the system
                ' text colour; its depth is taken from that style's font size, so a 12pt font
                ' gives a depth of 12.
                If (FontStyleSelected.ForeColor <> SystemColors.WindowText) Then
                    Me.Pic1.BorderShadowColor = FontStyleSelected.ForeColor
                    Me.Pic1.BorderShadowDepth = FontStyleSelected.Font.Size
                    Me.Pic1.DrawBorderShadow = True
                End If

                ' ohne Schatten
                Dim FontStyleNormal As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Normal)
                ' A non-default Normal colour gives a solid border in that colour; otherwise the
                ' border is removed. When Style is empty, neither branch runs and the designer's
                ' border settings stay.
                If (FontStyleNormal.ForeColor <> SystemColors.WindowText) Then
                    Me.Pic1.BorderStyle = UIElementBorderStyle.Solid
                    Me.Pic1.Appearance.BorderColor = FontStyleNormal.ForeColor
                Else
                    Me.Pic1.BorderStyle = UIElementBorderStyle.None
                End If
            End If

            ' Hintergrundfarbe auf transparent setzen, sonst gibt es mit Dia und Powerpoint Probleme
            Me.Pic1.BackColor = Color.Transparent

            ' immer Skalieren
            Me.Pic1.ScaleImage = Infragistics.Win.ScaleImage.Always

        End Sub
#End Region

#Region " Control-Behavior "

        Private Function GetBlankImage() As Image
            ' The placeholder is 10 pixels smaller than the control in each direction: a 110x60
            ' control gives a 100x50 bitmap with a frame and both diagonals, drawn as an X. A
            ' control 10 pixels or less in either direction makes the Bitmap constructor throw,
            ' and InitPicture's catch then shows no image.
            Dim Bmp As New Bitmap(CInt(Me.Width) - 10, CInt(Me.Height) - 10)
            Dim G As Graphics = Graphics.FromImage(Bmp)
            Dim Pen As New Pen(Drawing.Color.OrangeRed, 2I)
            G.DrawRectangle(Pen, New Rectangle(0I, 0I, CInt(Bmp.Width), CInt(Bmp.Height)))
            G.DrawLine(Pen, 0I, 0I, CInt(Bmp.Width), CInt(Bmp.Height))
            G.DrawLine(Pen, 0I, CInt(Bmp.Height), Bmp.Width, 0I)
            Pen.Dispose()
            G.Dispose()

            Return Bmp
        End Function

        Private Sub InitPicture(ByVal ctlId As Int64, ByVal path As String) Handles KarteiBL.ShowPicture
            ' The event goes to every PictureBox on the form, so each one ignores requests for
            ' other control Ids.
            If (Me.CtlInfo.Id <> ctlId) Then Return

            Try
                Dim Img As Image

                If (path <> "") Then
                    FileName = path

                    ' Bild direkt laden
                    Img = Image.FromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(path)))
                Else
                    'Bild wurde bereits einmal geladen
                    If (FileName <> "") Then
                        ' An empty path reloads the last file this control showed; when none is
                        ' stored, the placeholder is used.
                        Img = Image.FromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(Me.FileName)))
                    Else
                        ' PlatzhalterBild anzeigen
                        Img = GetBlankImage()
                    End If
                End If

                'Das Bild mit Exif-Daten drehen
                Me.SetPicture(ImageHelper.ImageRotateWithExifOrientation(Img))

                Me.Pic1.Refresh()

            Catch ex As Exception
                ' Any load error, such as a missing file or one that is not an image, leaves the
                ' control empty.
                Me.SetPicture(Nothing)
            Finally
                ' This runs even after an error, so FileName, tooltip and cursor always follow the
                ' path just passed; an empty path therefore clears FileName after the reload
                ' above.
                InitDirectStart(path)
            End Try
        End Sub

        Private Sub SetPicture(ByVal newImg As Image)
            Dim OldImg As Image = TryCast(Me.Pic1.Image, Image)
            Me.Pic1.Image = newImg
            ' Disposing the old image frees its memory. The identity check stops it from disposing
            ' the image it has just assigned.
            If OldImg IsNot Nothing AndAlso OldImg IsNot newImg Then
                OldImg.Dispose()
            End If
        End Sub

        Private Sub InitDirectStart(ByVal path As String)
            Me.FileName = path
            ' The tooltip and hand cursor are only shown when a click would open the file, using
            ' the same condition as Pic1Click.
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

#End Region

#Region " IDeveloperDataControl "

        Friend Sub InitializeData()
            Try
                ' Clearing the name first means an empty path from BL shows the placeholder, not a
                ' file from an earlier record.
                Me.FileName = ""

                Dim sFilePath As String = BL.GetPictureBoxFilePath(Me.CtlInfo)
                ' When BL returns Nothing, InitPicture is skipped and the current image stays.
                If sFilePath IsNot Nothing Then
                    Me.InitPicture(Me.CtlInfo.Id, sFilePath)
                End If

            Catch ex As Exception
                Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
            End Try
        End Sub

        Private Sub IDeveloperDataControl_InitializeData() Implements IDeveloperDataControl.InitializeData
            InitializeData()
        End Sub

        Friend Sub ResetData()
            Me.Pic1.Image = Nothing
        End Sub

        Private Sub IDeveloperDataControl_ResetData() Implements IDeveloperDataControl.ResetData
            ResetData()
        End Sub

#End Region

#Region " control handlers "

        Private Sub Pic1Click(sender As System.Object, e As System.EventArgs) Handles Pic1.Click
            Try
                If Not String.IsNullOrEmpty(Me.FileName) AndAlso Not Me.CtlInfo.Zugriff Then
                    If System.IO.File.Exists(Me.FileName) Then
                        ' The file is opened with whatever program the shell associates with its
                        ' type.
                        Process.Start(Me.FileName)
                    Else
                        ' A missing file is reported as information with its path, not raised as
                        ' an error.
                        Dim ErrMessage As String = String.Format(Resources.Resources.ERR_0003, Me.FileName)
                        CynoDor.Win.Dialogs.MessageBox.ShowInfo(ErrMessage)
                    End If
                End If
            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

#End Region

    End Class

End Namespace
