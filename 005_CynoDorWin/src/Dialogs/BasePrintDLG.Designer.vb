Namespace Dialogs

    Partial Class BasePrintDLG
        Inherits Infragistics.Win.Printing.UltraPrintPreviewDialog

        Protected WithEvents UltraPrintDocument1 As Infragistics.Win.Printing.UltraPrintDocument
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Designer unterstützung
        ''' </summary>
        ''' <remarks></remarks>
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.UltraPrintDocument1 = New Infragistics.Win.Printing.UltraPrintDocument(Me.components)
            Me.SuspendLayout()
            '
            'UltraPrintDocument1
            '
            Me.UltraPrintDocument1.Footer.BorderSides = CType((System.Windows.Forms.Border3DSide.Top), System.Windows.Forms.Border3DSide)
            Me.UltraPrintDocument1.Footer.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
            Me.UltraPrintDocument1.Footer.Margins.Right = 10
            Me.UltraPrintDocument1.Footer.TextLeft = "[Date Printed]"
            Me.UltraPrintDocument1.Footer.TextRight = "Seite [Page #]"
            Me.Document = Me.UltraPrintDocument1
            Me.Name = "BasePrintDLG"
            Me.ShowIcon = False
            Me.StatusBarVisible = False
            Me.ThumbnailAreaVisible = False
            Me.UseAntiAlias = True
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
