' Adds optional type-ahead completion: when a key is released, the text typed so far is matched
' against the items and the first match is selected, and the two selection fields keep the
' highlighted range between key events.
Namespace Controls

    Partial Public Class ComboBox

        Private mSelLength As Integer
        Private mSelStart As Integer
        Private mAutoComplete As Boolean

        Public Property AutoComplete() As Boolean
            Get
                Return mAutoComplete
            End Get
            Set(ByVal value As Boolean)
                mAutoComplete = value
            End Set
        End Property

        Private Sub ComboBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
            ' Navigation and editing keys such as Backspace, Delete, the arrows, Home, End and Tab
            ' are skipped, so erasing or moving the caret never triggers a new completion.
            If AutoComplete AndAlso Not (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Down Or e.KeyCode = Keys.PageUp Or e.KeyCode = Keys.PageDown Or e.KeyCode = Keys.Home Or e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.Tab Or e.KeyCode = Keys.End) Then
                Dim index As Integer
                Dim typedText As String = Me.Text
                index = FindString(typedText)
                If index > -1 Then
                    Dim itemLength As Integer = Items(index).ToString().Length
                    Me.SelectedIndex = index
                    Dim typedLength As Integer = typedText.Length
                    ' Example: typing "Hu" matches "Hund", giving a selection start of 2 and a
                    ' length of 4. If the text already equals the whole item and something is
                    ' selected, the range stored on the previous key is reused.
                    If Not (itemLength = typedText.Length) Or SelectedText.Length = 0 Then
                        mSelLength = itemLength
                        mSelStart = typedLength
                    End If
                    SelectionLength = mSelLength
                    SelectionStart = mSelStart
                End If
            End If
        End Sub

    End Class

End Namespace
