Namespace Controls
''' <summary>
''' Grid der Dialog-Tabellen (DialogBox): ein BaseGrid, dessen Zeilen über die Add/Edit/Delete-Events
''' ihren Dialog öffnen.
''' </summary>
Public Class BaseDialogGrid
    Inherits BaseGrid

End Class
End Namespace
