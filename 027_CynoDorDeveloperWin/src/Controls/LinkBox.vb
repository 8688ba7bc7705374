' Shows a framed block of caption/value rows for a link box control and offers a button that opens
' the LinkBoxDLG dialog. The main constructor builds the group box once. InitializeData then
' disposes the box's children and rebuilds the rows from this control's child control infos and
' the first row returned by BL.GetLinkBoxValues. When KarteiBL raises RefreshData for this
' control's Id, the rows are rebuilt in place and existing value labels are reused. The picture
' button is recreated on each build and hidden whenever the base raises SetReadOnly.
Imports CynoDor.Fehler
Imports CynoDor.Developer.Win.Dialogs
Imports CynoDor.Win.Controls
Imports CynoDor
Imports CynoDor.Data

Namespace Controls
    Partial Friend Class LinkBox
        Implements CynoDor.IDeveloperDataControl

        'Elemente
        Private WithEvents PicButton As PictureButton

        Private GroupBox As Infragistics.Win.Misc.UltraGroupBox

        ''' <summary>
        ''' Standardkonstruktor für den Designer
        ''' </summary>
        ''' <remarks>i.d.R. nicht aufrufen, zwingend aus Kompatibilitätsgründen</remarks>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Hauptkonstruktor, der von der Control-Factory zum erzeugen des Controls verwendet wird
        ''' </summary>
        Friend Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL)
            ' Any failure while building the group box is rethrown as a DeveloperException that
            ' carries this control's CtlInfo.
            Try
                InitializeGroupBox()
            Catch ex As Exception
                Throw New DeveloperException(Me.CtlInfo, ex)
            End Try
        End Sub

        Private Sub InitializeGroupBox()
            Dim font = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Default)

            GroupBox = New Infragistics.Win.Misc.UltraGroupBox()

            ' The control moves up by half a row spacing and grows by half a row spacing minus 2
            ' pixels, which gives the header room above the first row; with ZeilenAbstand 20, Y
            ' drops by 10 and Height grows by 8.
            Dim loc = Location
            loc.Y = CInt(loc.Y - 0.5 * ZeilenAbstand)
            Location = loc
            Height = CInt(Height + 0.5 * ZeilenAbstand - 2)
            GroupBox.Dock = DockStyle.Fill
            GroupBox.Text = CtlInfo.Text1
            GroupBox.BackColor = Color.Transparent

            ' The font's appearance is applied to the header only for the GroupBox or Default font
            ' types; any other type keeps the group box's default header look.
            If font.Typ = GcfStyleInfo.DeveloperFontStyleType.GroupBox OrElse _
                font.Typ = GcfStyleInfo.DeveloperFontStyleType.Default _
                Then
                GroupBox.HeaderAppearance = font.ToAppearance()
            End If
            GroupBox.ViewStyle = GetGroupBoxStyle()
            Controls.Add(GroupBox)
        End Sub

        Private Sub InitializeControl(lInitButton As Boolean)
            Dim lbl As Label
            Dim lblVal As Label
            ' Rows start at y = 16, below the group box header, and each row moves y down by the
            ' caption height plus 1.
            Dim y As Integer = 16

            Dim attrName As String
            Dim attributes As String()
            Dim attrCount As Integer
            Dim iAttribut As Integer
            Dim aControls As GcfControlInfo()
            Dim ctlItem As GcfControlInfo

            Dim font = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.LinkLabel)
            Dim sCtrlName As String

            Dim dt = BL.GetLinkBoxValues(CtlInfo)
            TabStop = False
            ' Every child control info must be of type LinkLabel. A missing list throws ERR_0062
            ' and any other type throws ERR_0060, and rows already built stay in the box.
            aControls = KarteiBL.Gcf.GetControlInfos(CtlInfo.DialogId, CtlInfo.Id)
            If aControls Is Nothing Then
                Dim errFormat = CynoDor.Resources.Resources.ERR_0062
                Dim error_msg = String.Format(errFormat, CtlInfo.Id)
                Throw New Exception(error_msg)
            End If
            For Each ctlItem In aControls

                If ctlItem.Typ = "LinkLabel" Then
                    sCtrlName = "lblCaption" & ctlItem.Text1
                    ' A caption label with the same name from an earlier build is disposed and
                    ' replaced by a new one.
                    If GroupBox.Controls.ContainsKey(sCtrlName) Then
                        GroupBox.Controls(sCtrlName).Dispose()
                    End If
                    lbl = New Label()
                    lbl.Name = sCtrlName
                    lbl.TextAlign = ContentAlignment.MiddleLeft
                    lbl.Height = CInt(13 * DpiScaleFaktor)
                    lbl.BackColor = Color.Transparent
                    lbl.AutoSize = True
                    lbl.Left = 7

                    If font.Typ = GcfStyleInfo.DeveloperFontStyleType.GroupBox OrElse _
                        font.Typ = GcfStyleInfo.DeveloperFontStyleType.LinkLabel Then
                        lbl.Font = font.Font
                        lbl.ForeColor = font.ForeColor
                    End If

                    lbl.Top = y
                    lbl.Text = ctlItem.Text1

                    ' DbSpalte may list several columns separated by semicolons. Their trimmed
                    ' values from the first data row are joined with single spaces, so columns A;B
                    ' holding x and y give "x y". A space is added only once the text is
                    ' non-empty, and with no data rows the value stays empty.
                    attrName = ctlItem.DbSpalte
                    attributes = attrName.Split(CChar(";"))
                    attrCount = attributes.Length - 1

                    attrName = ""

                    If dt.Rows.Count > 0 Then
                        For iAttribut = 0 To attrCount
                            If attrName <> "" Then
                                attrName = attrName & " "
                            End If
                            attrName &= dt.Rows(0).GetTrimmedRecValueS(attributes(iAttribut))
                        Next
                    End If

                    sCtrlName = "lblValues" & ctlItem.Text1
                    ' Unlike captions, an existing value label is kept, and only its text and
                    ' position are updated.
                    If GroupBox.Controls.ContainsKey(sCtrlName) Then
                        lblVal = CType(GroupBox.Controls(sCtrlName), Label)
                    Else
                        lblVal = New Label
                        lblVal.Name = sCtrlName

                        If font.Typ = GcfStyleInfo.DeveloperFontStyleType.GroupBox OrElse _
                            font.Typ = GcfStyleInfo.DeveloperFontStyleType.LinkLabel Then
                            lblVal.Font = font.Font
                            lblVal.ForeColor = font.ForeColor
                        End If

                        lblVal.Height = CInt(13 * DpiScaleFaktor)
                        lblVal.TextAlign = ContentAlignment.MiddleLeft
                        lblVal.BackColor = Color.Transparent
                    End If

                    lblVal.Text = attrName
                    lblVal.AutoSize = True
                    lblVal.Top = y
                    ' The value column starts at SpaltenAbstand times (Breite1 + 1) minus 10; with
                    ' SpaltenAbstand 8 and Breite1 10 that is x = 78.
                    lblVal.Left = SpaltenAbstand * (ctlItem.Breite1 + 1) - 10

                    y += lbl.Height + 1
                    GroupBox.Controls.Add(lbl)
                    GroupBox.Controls.Add(lblVal)
                Else
                    Dim errFormat = CynoDor.Resources.Resources.ERR_0060
                    Dim error_msg = String.Format(errFormat, CtlInfo.Id, "LinkLabel".ToString())
                    Throw New Exception(error_msg)
                End If
            Next

            ' InitializeData passes True, so the button is always rebuilt there; a refresh
            ' rebuilds it only when the base is not read-only.
            If lInitButton OrElse IsBaseReadonly() = False Then
                InitButton()
            End If
        End Sub

        Private Sub InitButton()
            ' The previous button is disposed first, so repeated builds do not stack buttons on
            ' the control.
            If PicButton IsNot Nothing Then
                PicButton.Dispose()
            End If
            PicButton = New PictureButton
            PicButton.StandardImage = PictureButton.PicIndex.AuswahlTabellen
            PicButton.Height = 19
            PicButton.Width = 19
            PicButton.Text = ""

            ' Without a header text the button sits at the top edge; otherwise it moves 9 pixels
            ' down to clear the header. It is right-aligned at Width - 19.
            If CtlInfo.Text1 = "" Then
                PicButton.Top = 0
            Else
                PicButton.Top = 9
            End If

            PicButton.Padding = New Size(2, 0)
            PicButton.Left = Width - 19
            PicButton.ShowOutline = False
            Controls.Add(PicButton)
            PicButton.BringToFront()
        End Sub

        Private Sub BtnClick(sender As Object, e As EventArgs) Handles PicButton.Click
            Dim dlg As LinkBoxDLG = Nothing

            ' Errors from creating or showing the dialog are reported through the application
            ' message service instead of propagating, and the dialog is disposed in every case.
            Try
                dlg = New LinkBoxDLG(KarteiBL, CtlInfo)
                dlg.ShowDialog(ParentForm)
            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            Finally
                If Not dlg Is Nothing Then
                    dlg.Dispose()
                    dlg = Nothing
                End If
            End Try
        End Sub

#Region "Funktionen"
        Public Sub InitializeData() _
            Implements CynoDor.IDeveloperDataControl.InitializeData
            DisposeGroupBoxControls()
            GroupBox.Controls.Clear()
            InitializeControl(True)
        End Sub

        Private Sub DisposeGroupBoxControls()
            ' The loop runs backwards because disposing a child removes it from the Controls
            ' collection, which would shift the indices ahead of a forward loop.
            For i As Integer = GroupBox.Controls.Count - 1 To 0 Step -1
                GroupBox.Controls(i).Dispose()
            Next
        End Sub

        Public Sub ResetData() _
            Implements CynoDor.IDeveloperDataControl.ResetData
            DisposeGroupBoxControls()
            GroupBox.Controls.Clear()
        End Sub

        ''' <summary>
        ''' KarteiBL raises this event with a control Id, and only the matching LinkBox rebuilds.
        ''' Failures are shown as messages rather than thrown back to the event source.
        ''' </summary>
        Private Sub RefreshData(ctlID As Long) Handles KarteiBL.RefreshData
            Try
                If CtlInfo.Id = ctlID Then
                    InitializeControl(False)
                End If
            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Read-only state only toggles the button's visibility; the rows stay unchanged.
        ''' </summary>
        Private Sub SetIsReadOnly(value As Boolean) Handles MyBase.SetReadOnly
            PicButton.Visible = Not value
        End Sub
#End Region

    End Class
End Namespace
