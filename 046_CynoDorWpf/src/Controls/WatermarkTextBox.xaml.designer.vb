Namespace Controls
Partial Public Class WatermarkTextBox
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''tbDefaultInput-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents tbDefaultInput As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''tbUserInput-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents tbUserInput As Global.System.Windows.Controls.TextBox
End Class
End Namespace
