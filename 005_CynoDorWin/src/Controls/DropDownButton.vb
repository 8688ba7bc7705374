' Wraps a drop-down button around a list view. The first added item supplies the button caption,
' and from the second item on the list opens as a popup. A click in that popup sets the caption
' and closes the popup.
Namespace Controls

    Partial Public Class DropDownButton
        Inherits Infragistics.Win.Misc.UltraDropDownButton

        Private mOrgText As String


        Public Sub New()
            MyBase.New()

            InitializeComponent()

        End Sub

        Public ReadOnly Property OriginalText() As String
            Get
                Return mOrgText
            End Get
        End Property


        Public Overloads Sub AddItem(ByVal text As String)
            Dim item As New ListViewItem
            item.Text = text
            AddItem(item)
        End Sub

        ''' <summary>
        ''' With only one item, the button keeps the original text and shows it with every
        ''' underscore removed. The popup is attached only once a second item exists.
        ''' </summary>
        Public Overloads Sub AddItem(ByVal item As ListViewItem)
            ListView1.Items.Add(item)
            If ListView1.Items.Count = 1 Then
                mOrgText = item.Text
                MyBase.Text = mOrgText.Replace("_", "")
            ElseIf ListView1.Items.Count > 1 Then
                PopupItem = UltraPopupControlContainer1
            End If

        End Sub

        Private Sub ListView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.Click
            If ListView1.SelectedItems.Count = 1 Then
                ' The picked item's text is used unchanged, so underscores are not stripped here.
                MyBase.Text = ListView1.SelectedItems(0).Text
            End If
            Dim container As Infragistics.Win.Misc.UltraPopupControlContainer
            container = Infragistics.Win.Misc.UltraPopupControlContainer.FromControl(ListView1)
            If container IsNot Nothing Then
                container.Close()
            End If
        End Sub

    End Class

End Namespace
