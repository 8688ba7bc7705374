' A user control that wraps one PictureButton and re-raises its Click as ButtonClicked. The
' designer layout gives it a default image and a 24-pixel size. InitializeControl then replaces
' the text and size with values from the control info and the spacing of the base control.
Imports CynoDor.Shared
Imports System.ComponentModel
Imports CynoDor.Win.Controls
Imports System.Drawing

Namespace Win.Controls
Friend Class BaseButton
    Inherits BaseControl

Friend Event ButtonClicked(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal pDisposing As Boolean)
        If pDisposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(pDisposing)
    End Sub

    Friend WithEvents Button As CynoDor.Win.Controls.PictureButton
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.Button = New CynoDor.Win.Controls.PictureButton
        Me.SuspendLayout()
        '
        'Button
        '
        Appearance1.Image = CynoDor.Win.Controls.PictureButton.PicIndex.E16x16Kalander
        Me.Button.Appearance = Appearance1
        Me.Button.ImageTransparentColor = System.Drawing.Color.White
        Me.Button.Location = New System.Drawing.Point(0, 0)
        Me.Button.Name = "Button"
        Me.Button.Padding = New System.Drawing.Size(1, 0)
        Me.Button.ShowFocusRect = False
        Me.Button.Size = New System.Drawing.Size(24, 24)
        Me.Button.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.E16x16Kalander
        Me.Button.TabIndex = 0
        Me.Controls.Add(Me.Button)
        '
        'Button
        '
        Me.Name = "Button"
        Me.Size = New System.Drawing.Size(32, 32)
        Me.ResumeLayout(False)

    End Sub

    Public Sub New(ByVal ctlInfo As GcfControlInfo, _
      ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        ' Initial-Aufruf
        InitializeComponent()

        InitializeControl()
    End Sub

    Private Sub InitializeControl()
        Me.TabStop = False
        Button.Text = Ctlinfo.Text1

        Button.StandardImage = -1
        ' Width is column spacing times Breite, for example 30 * 4 = 120 pixels; CShort throws an
        ' OverflowException above 32767.
        Button.Width = CShort(SpaltenAbstand * Ctlinfo.Breite)
        Button.Height = KarteiBL.GetControlHeight(Ctlinfo)

        'ebenfalls die Höhe des UserControl korrigieren
        Me.Width = Button.Width
        ' The user control takes the button's size, so no area is left around the button.
        Me.Height = Button.Height
    End Sub

    Private Sub ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button.Click
        ' The original sender is passed on, so handlers receive the inner PictureButton, not this
        ' control.
        RaiseEvent ButtonClicked(sender, e)
    End Sub

End Class
End Namespace
