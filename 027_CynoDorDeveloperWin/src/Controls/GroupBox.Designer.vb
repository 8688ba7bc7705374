Namespace Controls
    Partial Class GroupBox

        Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
            If pDisposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(pDisposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        'Diese Methode ist für die Unterstützung des Designers erforderlich.
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.Gb1 = New Infragistics.Win.Misc.UltraGroupBox()
            CType(Me.Gb1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'Gb1
            '
            Me.Gb1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Gb1.Location = New System.Drawing.Point(17, 17)
            Me.Gb1.Name = "Gb1"
            Me.Gb1.Size = New System.Drawing.Size(240, 150)
            Me.Gb1.SupportThemes = False
            Me.Gb1.TabIndex = 0
            Me.Gb1.TabStop = False
            Me.Gb1.Text = "gb"
            '
            'GroupBox
            '
            Me.Controls.Add(Me.Gb1)
            Me.Size = New System.Drawing.Size(240, 150)
            CType(Me.Gb1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents Gb1 As Infragistics.Win.Misc.UltraGroupBox

    End Class
End Namespace
