Namespace Controls

    Partial Public Class TextBox

        ''' <summary>
        ''' Exposes the control's Appearance.TextHAlign as a WinForms HorizontalAlignment,
        ''' translating between the two enumerations on every get and set.
        ''' </summary>
        Public Property TextAlign() As HorizontalAlignment
            Get
                Dim HA As HorizontalAlignment
                ' Each named HAlign maps to the HorizontalAlignment of the same name, so a value
                ' written by the setter reads back unchanged.
                Select Case Appearance.TextHAlign
                    Case Infragistics.Win.HAlign.Center : HA = HorizontalAlignment.Center
                    Case Infragistics.Win.HAlign.Left : HA = HorizontalAlignment.Left
                    Case Infragistics.Win.HAlign.Right : HA = HorizontalAlignment.Right
                    ' Any other HAlign, for example Default, reads back as Left.
                    Case Else : HA = HorizontalAlignment.Left
                End Select
                Return HA
            End Get
            Set(ByVal value As HorizontalAlignment)
                ' Values other than the three named ones leave the current alignment unchanged.
                Select Case value
                    ' For example, assigning HorizontalAlignment.Center writes HAlign.Center into
                    ' Appearance, and the getter then returns Center again.
                    Case HorizontalAlignment.Center : Appearance.TextHAlign = Infragistics.Win.HAlign.Center
                    Case HorizontalAlignment.Left : Appearance.TextHAlign = Infragistics.Win.HAlign.Left
                    Case HorizontalAlignment.Right : Appearance.TextHAlign = Infragistics.Win.HAlign.Right
                End Select
            End Set
        End Property


    End Class

End Namespace
