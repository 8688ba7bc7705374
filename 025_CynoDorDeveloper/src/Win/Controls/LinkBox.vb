' Shows a grouped, read-only list of linked values, one caption label and one value label per
' configured "LinkLabel" entry, plus a link button that opens a LinkBoxDLG dialog. The constructor
' builds only the group box. InitializeData clears it and then fills the labels and button from
' the first row that BL.GetLinkBoxValues returns. A KarteiBL.RefreshData event with this control's
' id rebuilds the labels, ResetData only empties the group box, and the read-only state hides or
' shows the button.
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor._Globals
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Fehler
Imports IGcfControlInfo = CynoDor.Contracts.Developer.IGcfControlInfo
Namespace Win.Controls
Friend Class LinkBox
    Inherits BaseControl
    Implements IDeveloperDataControl

    Private WithEvents PicButton As CynoDor.Win.Controls.PictureButton
    Private GroupBox As Infragistics.Win.Misc.UltraGroupBox

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Any failure while building the group box is rethrown as a DeveloperException that carries
    ''' this control's info.
    ''' </summary>
    Friend Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            InitializeGroupBox()
        Catch ex As Exception
            Throw New DeveloperException(Me.CtlInfo, ex)
        End Try
    End Sub

    Private Sub InitializeGroupBox()
        Dim devLableStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Label)
        Me.GroupBox = New Infragistics.Win.Misc.UltraGroupBox
        ' Moves the control up by half a row spacing and makes it taller by half a spacing less
        ' two pixels, so the header sits above the row; with ZeilenAbstand 20 the control moves up
        ' 10 and grows by 8.
        Me.Location = New Point(Me.Location.X, CInt(Me.Location.Y - 0.5 * ZeilenAbstand))
        Me.Height = CInt(Me.Height + 0.5 * ZeilenAbstand - 2)
        Me.GroupBox.Dock = DockStyle.Fill
        Me.GroupBox.Text = Me.CtlInfo.Text1
        Me.GroupBox.BackColor = System.Drawing.Color.Transparent
        If devLableStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.Header OrElse
           devLableStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.Label Then
            Me.GroupBox.HeaderAppearance = devLableStyle.ToAppearance
        End If
        Me.GroupBox.ViewStyle = GetGroupBoxStyle()
        Me.Controls.Add(Me.GroupBox)
    End Sub

    Private Sub InitializeControl(ByVal lInitButton As Boolean)
        ' Rows start at 16 to clear the group box header, and each row then moves down by the
        ' caption height plus one pixel.
        Dim y As Integer = 16
        Dim lblValues As System.Windows.Forms.Label

        Dim devValueStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Value)

        Dim dt As DataTable =
            BL.GetLinkBoxValues(Me.CtlInfo)

        Me.TabStop = False
        Dim gcfControlInfos = KarteiBL.Gcf.GetControlInfos(CtlInfo.DialogId, CtlInfo.Id)
        ' Without child control definitions the box cannot be built, so this throws ERR_0062 with
        ' the control id.
        If gcfControlInfos Is Nothing Then
            Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0062, Me.CtlInfo.Id))
        End If
        For Each gcfControlInfo As IGcfControlInfo In gcfControlInfos
            If (gcfControlInfo.Typ = "LinkLabel") Then

                Dim labelName As String = "lblCaption" & gcfControlInfo.Text1
                ' An existing caption with the same name is disposed first, so a rebuild replaces
                ' it instead of adding a second one.
                If Me.GroupBox.Controls.ContainsKey(labelName) Then Me.GroupBox.Controls(labelName).Dispose()

                Dim lblCaption As New System.Windows.Forms.Label With {
                    .Name = labelName,
                    .TextAlign = ContentAlignment.MiddleLeft,
                    .Height = CInt(13 * DpiScaleFaktor),
                    .BackColor = System.Drawing.Color.Transparent,
                    .AutoSize = True,
                    .Left = 7
                }
                If devValueStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.Header OrElse
                   devValueStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.Value Then
                    lblCaption.Font = devValueStyle.Font
                    lblCaption.ForeColor = devValueStyle.ForeColor
                End If
                lblCaption.Top = y
                lblCaption.Text = gcfControlInfo.Text1

                ' DbSpalte holds semicolon-separated column names, and their trimmed values from
                ' the first data row are joined by single spaces. For "A;B" with "Max" and
                ' "Muster" the result is "Max Muster". An empty A gives "Muster", an empty B gives
                ' "Max " with a trailing space, and no rows give an empty string.
                Dim s As String = gcfControlInfo.DbSpalte
                Dim values() As String = s.Split(New Char() {";"c})

                Dim loops As Integer = values.Length - 1
                Dim value As String
                value = ""
                If (dt.Rows.Count() > 0) Then
                    For i As Integer = 0 To loops
                        If Not value = "" Then
                            value = value & " "
                        End If
                        value = value & DataTools.GetTrimmedRecValueS(dt.Rows(0), values(i))
                    Next
                End If

                labelName = "lblValues" & gcfControlInfo.Text1
                ' A value label that already exists is reused, so it keeps the font set when it
                ' was created, and only its text and position are updated.
                If Me.GroupBox.Controls.ContainsKey(labelName) Then
                    lblValues = CType(Me.GroupBox.Controls(labelName), System.Windows.Forms.Label)
                Else
                    lblValues = New System.Windows.Forms.Label() With {.Name = labelName}
                    If devValueStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.Header OrElse
                       devValueStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.Value Then
                        lblValues.Font = devValueStyle.Font
                        lblValues.ForeColor = devValueStyle.ForeColor
                    End If
                    lblValues.Height = CInt(13 * DpiScaleFaktor)
                    lblValues.TextAlign = ContentAlignment.MiddleLeft
                    lblValues.BackColor = System.Drawing.Color.Transparent
                End If

                lblValues.Text = value
                lblValues.AutoSize = True
                lblValues.Top = y
                ' The value column starts at the entry's Breite1 plus one, in column spacings,
                ' minus 10 pixels; with SpaltenAbstand 10 and Breite1 5 it starts at 50.
                lblValues.Left = CInt(Me.SpaltenAbstand * (gcfControlInfo.Breite1 + 1) - 10)

                y += lblCaption.Height + 1
                Me.GroupBox.Controls.Add(lblCaption)
                Me.GroupBox.Controls.Add(lblValues)
            Else
                ' Only "LinkLabel" entries are allowed, and any other type stops the build with
                ' ERR_0060.
                Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0060, Me.CtlInfo.Id, "LinkLabel"))
            End If

        Next

        ' InitializeData passes True, so it always builds the button; a refresh passes False, so
        ' it builds the button only when the base is not read-only.
        If lInitButton OrElse (Not Me.IsBaseReadonly) Then
            Call InitButton()
        End If

    End Sub

    Private Sub InitButton()
        ' The previous button is disposed so that repeated builds do not stack buttons.
        If PicButton IsNot Nothing Then PicButton.Dispose()
        PicButton = New CynoDor.Win.Controls.PictureButton With {
            .StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.Link,
            .Height = 19,
            .Width = 19
        }

        PicButton.Text = ""
        ' Without header text the button sits at the top; with header text it moves down 9 pixels
        ' to line up with the header.
        If Me.CtlInfo.Text1 = "" Then
            Me.PicButton.Top = 0
        Else
            Me.PicButton.Top = 9
        End If

        Me.PicButton.Padding = New Size(2, 0)
        Me.PicButton.Left = Me.Width - 19
        Me.PicButton.ShowOutline = False

        Me.Controls.Add(Me.PicButton)
        Me.PicButton.BringToFront()

    End Sub

    ''' <summary>
    ''' The dialog runs modally over the parent form, any error is shown to the user, and the dialog
    ''' is always disposed.
    ''' </summary>
    Private Sub BtnClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicButton.Click

        Dim dlg As Dialogs.LinkBoxDLG = Nothing

        Try
            dlg = New Dialogs.LinkBoxDLG(Me.KarteiBL, Me.CtlInfo)
            dlg.ShowDialog(Me.ParentForm)
            Exit Try
        Catch exc As Exception
            Globals.Info.Message.Show(exc)
        Finally
            If (Not dlg Is Nothing) Then
                dlg.Dispose()
                dlg = Nothing
            End If
        End Try
    End Sub

    Public Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        ' Disposing a control removes it from its parent's collection, so this loop empties the
        ' group box. The button lives on the control itself and survives.
        Do While Me.GroupBox.Controls.Count > 0
            Me.GroupBox.Controls(0).Dispose()
        Loop
        Call InitializeControl(True)
    End Sub

    Public Sub ResetData() Implements IDeveloperDataControl.ResetData
        Do While Me.GroupBox.Controls.Count > 0
            Me.GroupBox.Controls(0).Dispose()
        Loop
    End Sub

    ''' <summary>
    ''' Reacts only to refresh requests for this control's id and shows errors instead of passing
    ''' them on.
    ''' </summary>
    Private Sub RefreshData(ByVal ctlId As Long) Handles KarteiBL.RefreshData
        Try
            If (Me.CtlInfo.Id = ctlId) Then
                Me.InitializeControl(False)
            End If
        Catch e As Exception
            Globals.Info.Message.Show(e)
        End Try

    End Sub

    Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly
        Me.PicButton.Visible = Not value
    End Sub
End Class
End Namespace
