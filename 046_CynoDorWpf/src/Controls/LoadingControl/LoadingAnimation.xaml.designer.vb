Namespace Controls.LoadingControl
Partial Public Class LoadingAnimation
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''ProgressAnimation_BeginStoryboard-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents ProgressAnimation_BeginStoryboard As Global.System.Windows.Media.Animation.BeginStoryboard
    
    '''<summary>
    '''LayoutRoot-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''block-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block1 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block2 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block3 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block4 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block5 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block6 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block7 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block8 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block9 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block10 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block11 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block12 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block13-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block13 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block14-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block14 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block15-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block15 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block16-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block16 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
    
    '''<summary>
    '''block17-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents block17 As Global.CynoDor.Wpf.Controls.LoadingControl.Block
End Class
End Namespace
