Namespace CynoDor.Exporter.View
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm))
        Me.cntDb = New System.Windows.Forms.Label()
        Me.cntLabelUser = New System.Windows.Forms.Label()
        Me.cntUser = New System.Windows.Forms.TextBox()
        Me.cntPassword = New System.Windows.Forms.TextBox()
        Me.cntLabelPassword = New System.Windows.Forms.Label()
        Me.cntOk = New System.Windows.Forms.Button()
        Me.cntCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cntDb
        '
        resources.ApplyResources(Me.cntDb, "cntDb")
        Me.cntDb.Name = "cntDb"
        '
        'cntLabelUser
        '
        resources.ApplyResources(Me.cntLabelUser, "cntLabelUser")
        Me.cntLabelUser.Name = "cntLabelUser"
        '
        'cntUser
        '
        resources.ApplyResources(Me.cntUser, "cntUser")
        Me.cntUser.Name = "cntUser"
        '
        'cntPassword
        '
        resources.ApplyResources(Me.cntPassword, "cntPassword")
        Me.cntPassword.Name = "cntPassword"
        '
        'cntLabelPassword
        '
        resources.ApplyResources(Me.cntLabelPassword, "cntLabelPassword")
        Me.cntLabelPassword.Name = "cntLabelPassword"
        '
        'cntOk
        '
        resources.ApplyResources(Me.cntOk, "cntOk")
        Me.cntOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cntOk.Name = "cntOk"
        Me.cntOk.UseVisualStyleBackColor = True
        '
        'cntCancel
        '
        resources.ApplyResources(Me.cntCancel, "cntCancel")
        Me.cntCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cntCancel.Name = "cntCancel"
        Me.cntCancel.UseVisualStyleBackColor = True
        '
        'LoginForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cntOk)
        Me.Controls.Add(Me.cntCancel)
        Me.Controls.Add(Me.cntPassword)
        Me.Controls.Add(Me.cntLabelPassword)
        Me.Controls.Add(Me.cntUser)
        Me.Controls.Add(Me.cntLabelUser)
        Me.Controls.Add(Me.cntDb)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cntDb As System.Windows.Forms.Label
    Friend WithEvents cntLabelUser As System.Windows.Forms.Label
    Friend WithEvents cntUser As System.Windows.Forms.TextBox
    Friend WithEvents cntPassword As System.Windows.Forms.TextBox
    Friend WithEvents cntLabelPassword As System.Windows.Forms.Label
    Friend WithEvents cntOk As System.Windows.Forms.Button
    Friend WithEvents cntCancel As System.Windows.Forms.Button
End Class
End Namespace
