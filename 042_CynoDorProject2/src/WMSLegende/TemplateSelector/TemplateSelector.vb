Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Namespace WMSLegende.TemplateSelector
    Public Class TemplateSelector
        Inherits DataTemplateSelector

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim Element = TryCast(container, FrameworkElement)
            ' item must be a CollectionViewGroup. Bottom-level groups get the WmsTableHeader, and
            ' every higher group gets the GisTableHeader from the container's resources.
            Dim Item1 = DirectCast(item, CollectionViewGroup)
            ' we choose the template that will be the headerTemplate
            ' this is based on the level of the group. It's that easy!
            If (Item1.IsBottomLevel) Then
                Return TryCast(Element.FindResource("WmsTableHeader"), DataTemplate)
            End If
            Return TryCast(Element.FindResource("GisTableHeader"), DataTemplate)
        End Function
    End Class
End Namespace
