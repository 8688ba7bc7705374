Namespace Controls

    Partial Public Class DropDownButton
        Inherits Infragistics.Win.Misc.UltraDropDownButton

        Private components As System.ComponentModel.IContainer

        Friend WithEvents ListView1 As System.Windows.Forms.ListView
        Friend WithEvents UltraPopupControlContainer1 As Infragistics.Win.Misc.UltraPopupControlContainer

        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container
            UltraPopupControlContainer1 = New Infragistics.Win.Misc.UltraPopupControlContainer(components)
            ListView1 = New System.Windows.Forms.ListView
            SuspendLayout()
            ' UltraPopupControlContainer1
            UltraPopupControlContainer1.PopupControl = ListView1
            ' ListView1
            ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
            ListView1.Location = New System.Drawing.Point(0, 0)
            ListView1.Name = "ListView1"
            ListView1.Size = New System.Drawing.Size(144, 97)
            ListView1.TabIndex = 0
            ListView1.UseCompatibleStateImageBehavior = False
            ListView1.View = System.Windows.Forms.View.SmallIcon
            ListView1.Visible = False
            ' DropDownButton
            UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
            ResumeLayout(False)

        End Sub

    End Class

End Namespace
