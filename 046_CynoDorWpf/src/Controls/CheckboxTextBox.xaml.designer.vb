Namespace Controls
Partial Public Class CheckedTextBox
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''mainGrd-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents mainGrd As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''ChkTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents ChkTextBox As Global.System.Windows.Controls.CheckBox
    
    '''<summary>
    '''TxtBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld. 
    '''Durch Verschieben der Felddeklaration von der Designerdatei in die Codedatei muss der Feldtyp möglicherweise geändert werden.
    '''</remarks>
    Friend WithEvents TxtBox As Global.System.Windows.Controls.TextBox
End Class
End Namespace
