Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ButtonImageListProvider
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ButtonImageListProvider))
        Me.imlButtonPics = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'imlButtonPics
        '
        Me.imlButtonPics.ImageStream = CType(resources.GetObject("imlButtonPics.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlButtonPics.TransparentColor = System.Drawing.Color.Transparent
        Me.imlButtonPics.Images.SetKeyName(0, "")
        Me.imlButtonPics.Images.SetKeyName(1, "")
        Me.imlButtonPics.Images.SetKeyName(2, "")
        Me.imlButtonPics.Images.SetKeyName(3, "")
        Me.imlButtonPics.Images.SetKeyName(4, "")
        Me.imlButtonPics.Images.SetKeyName(5, "")
        Me.imlButtonPics.Images.SetKeyName(6, "")
        Me.imlButtonPics.Images.SetKeyName(7, "")
        Me.imlButtonPics.Images.SetKeyName(8, "")
        Me.imlButtonPics.Images.SetKeyName(9, "")
        Me.imlButtonPics.Images.SetKeyName(10, "")
        Me.imlButtonPics.Images.SetKeyName(11, "")
        Me.imlButtonPics.Images.SetKeyName(12, "")
        Me.imlButtonPics.Images.SetKeyName(13, "")
        Me.imlButtonPics.Images.SetKeyName(14, "")
        Me.imlButtonPics.Images.SetKeyName(15, "")
        Me.imlButtonPics.Images.SetKeyName(16, "")
        Me.imlButtonPics.Images.SetKeyName(17, "")
        Me.imlButtonPics.Images.SetKeyName(18, "")
        Me.imlButtonPics.Images.SetKeyName(19, "")
        Me.imlButtonPics.Images.SetKeyName(20, "CynoDor")
        Me.imlButtonPics.Images.SetKeyName(21, "Excel")
        Me.imlButtonPics.Images.SetKeyName(22, "")
        Me.imlButtonPics.Images.SetKeyName(23, "")
        Me.imlButtonPics.Images.SetKeyName(24, "")
        Me.imlButtonPics.Images.SetKeyName(25, "")
        Me.imlButtonPics.Images.SetKeyName(26, "")
        Me.imlButtonPics.Images.SetKeyName(27, "")
        Me.imlButtonPics.Images.SetKeyName(28, "")
        Me.imlButtonPics.Images.SetKeyName(29, "")
        Me.imlButtonPics.Images.SetKeyName(30, "")
        Me.imlButtonPics.Images.SetKeyName(31, "CynoDor.OpenDirectory.gif")
        Me.imlButtonPics.Images.SetKeyName(32, "User")
        Me.imlButtonPics.Images.SetKeyName(33, "Usergroup")
        Me.imlButtonPics.Images.SetKeyName(34, "Excel alt")
        '
        'ButtonImageListProvider
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ButtonImageListProvider"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents imlButtonPics As System.Windows.Forms.ImageList

End Class
End Namespace
