Namespace Styles
    ''' <summary>
    ''' Shared look of lists (042's conflict window binds these with x:Static): border and the background of a selected row.
    ''' </summary>
    Public NotInheritable Class Basic
        Public Shared ReadOnly Property BorderBrush As Brush = Brushes.LightGray
        Public Shared ReadOnly Property BorderThickness As New Thickness(1)
        Public Shared ReadOnly Property SelectedBackground As Brush = Brushes.LightSteelBlue
    End Class
End Namespace
