' A UI creation filter removes the drop-down button from a combo editor and stretches the text
' area over the freed space. DropTable attaches it while read-only and detaches it otherwise.
Imports Infragistics.Win

Namespace Win.Controls
    Public Class NoDropDownButtonCreationFilter
        Implements IUIElementCreationFilter

        Private Sub AfterCreateChildElements(parent As UIElement) Implements IUIElementCreationFilter.AfterCreateChildElements
            Dim ewc As EditorWithComboUIElement = TryCast(parent, EditorWithComboUIElement)

            If Not ewc Is Nothing Then
                Dim ddbe As DropDownButtonUIElement = TryCast(ewc.GetDescendant(GetType(DropDownButtonUIElement)), DropDownButtonUIElement)
                Dim ewtue As EditorWithTextUIElement = TryCast(ewc.GetDescendant(GetType(EditorWithTextUIElement)), EditorWithTextUIElement)

                ' The button is removed only when it is a direct child of the combo element.
                If ddbe IsNot Nothing AndAlso ewc.ChildElements.Contains(ddbe) Then
                    ewc.ChildElements.Remove(ddbe)

                    If ewtue IsNot Nothing Then
                        ' The text element is widened to the full inner area so no gap is left
                        ' where the button was.
                        ewtue.Rect = ewc.RectInsideBorders
                    End If
                End If
            End If
        End Sub

        Private Function BeforeCreateChildElements(parent As UIElement) As Boolean Implements IUIElementCreationFilter.BeforeCreateChildElements
            ' Returning False lets the normal child elements be created first.
            Return False
        End Function
    End Class
End Namespace
