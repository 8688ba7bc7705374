' A modal dialog that fills several wrap panels, one per tab, with image buttons, one for each
' selectable icon ID. Clicking a button stores that button's ID in IconID and closes the dialog
' with DialogResult True. The incoming ID is stored before the buttons are built, so AddImage can
' switch to the matching tab and focus the matching button. A Nothing ID is held as "-1", which is
' the ID of the "blank" button at the start of each panel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports CynoDor.Project.Management.Client.Fehler

Namespace IconChooser
  Partial Public Class IconChooserWindow
    Inherits Window


#Region "Ctors"

    Public Sub New()
      Me.New("")
    End Sub

    Public Sub New(id As String)
      ' IconID must be set before RefreshImageButtons runs, because AddImage compares each new
      ' button's ID against it.
      Me.IconID = id

      Me.InitializeComponent()
      Try
        RefreshImageButtons()
      Catch ex As Exception
        Message.Show(ex)
      End Try
    End Sub

#End Region


#Region "Eigenschaften"

    Private mIconID As String
    Public Property IconID As String
      Get
        Return mIconID
      End Get
      Set(value As String)
        ' Nothing becomes "-1", which equals CStr of the blank buttons' Tag, so "no icon" gets
        ' preselected.
        mIconID = If(value Is Nothing, "-1", value)
      End Set
    End Property

#End Region

    ''' <summary>
    ''' This flag is set when the first matching button is focused. Every panel starts with an ID -1
    ''' button, so without it later panels would take the selection away from the first match.
    ''' </summary>
    Private isSelectedSet As Boolean

    Private Sub ImageButton_Click(sender As Object, e As RoutedEventArgs)
      Try
        Dim btnImage = DirectCast(sender, Button)
        If btnImage.Tag IsNot Nothing Then
          ' The Tag holds the Integer ID, so CStr turns it into a string such as "1102".
          ' DialogResult True makes the caller's ShowDialog return True.
          IconID = CStr(btnImage.Tag)
        End If
        DialogResult = True
        Close()
      Catch ex As Exception
        Message.Show(ex)
      End Try

    End Sub

    Private Sub RefreshImageButtons()
      ' The flag is reset so a rebuild can preselect a button again.
      isSelectedSet = False
      AddImage(WPCynoDorIcons, -1, "blank", "kein Icon", 26)

      For i = 103 To 465 Step 2
        ' For i = 103 the button ID is 1102, the image is 1103.png and the tooltip reads "103".
        ' Step 2 visits every other number.
        AddImage(WPCynoDorIcons, i + 1000 - 1, CStr(i + 1000), CStr(i), 26)
      Next

      For i = 467 To 483 Step 2
        AddImage(WPCynoDorIcons, i + 1000 - 1, CStr(i + 1000), CStr(i), 26)
      Next

      AddImage(WPCynoDorIcons2, -1, "blank", "kein Icon", 26)
      For i = 485 To 653 Step 2
        AddImage(WPCynoDorIcons2, i + 1000 - 1, CStr(i + 1000), CStr(i), 26)
      Next

      'MapInfoKarten Symbole
      AddImage(WPMapInfoIcons1, -1, "blank", "kein Icon", 26)

      For i = 0 To 46
        ' In the MapInfo panels the ID, the image name and the tooltip are all i itself, and this
        ' panel uses 24-unit-wide images.
        AddImage(WPMapInfoIcons1, i, CStr(i), CStr(i), 24)
      Next

      For i = 175 To 188
        AddImage(WPMapInfoIcons1, i, CStr(i), CStr(i), 24)
      Next

      For i = 321 To 325
        AddImage(WPMapInfoIcons1, i, CStr(i), CStr(i), 24)
      Next

      For i = 332 To 368
        AddImage(WPMapInfoIcons1, i, CStr(i), CStr(i), 24)
      Next

      AddImage(WPMapInfoIcons2, -1, "blank", "kein Icon", 26)

      For i = 68 To 97
        AddImage(WPMapInfoIcons2, i, CStr(i), CStr(i), 26)
      Next

      For i = 124 To 174
        AddImage(WPMapInfoIcons2, i, CStr(i), CStr(i), 26)
      Next

      For i = 189 To 219
        AddImage(WPMapInfoIcons2, i, CStr(i), CStr(i), 26)
      Next

      For i = 252 To 320
        AddImage(WPMapInfoIcons2, i, CStr(i), CStr(i), 26)
      Next

      For i = 326 To 331
        AddImage(WPMapInfoIcons2, i, CStr(i), CStr(i), 26)
      Next

      AddImage(WPMapInfoIcons3, -1, "blank", "kein Icon", 26)
      For i = 47 To 67
        AddImage(WPMapInfoIcons3, i, CStr(i), CStr(i), 26)
      Next

      For i = 98 To 123
        AddImage(WPMapInfoIcons3, i, CStr(i), CStr(i), 26)
      Next

      For i = 220 To 251
        AddImage(WPMapInfoIcons3, i, CStr(i), CStr(i), 26)
      Next

    End Sub

    Private Sub AddImage(ctrl As WrapPanel, id As Integer,
                         shownIcon As String, ttip As String, icowidth As Double)
      Dim btn As New Button
      Dim img As New Image
      ' This is a relative pack URI to a PNG named after shownIcon in the Images/IconChooser
      ' folder of the CynoDor.Management assembly.
      img.Source = New BitmapImage(New Uri(String.Format("/CynoDor.Management;component/Images/IconChooser/{0}.png",
                                                          shownIcon), UriKind.Relative))
      img.Width = icowidth
      btn.Content = img
      btn.ToolTip = ttip
      btn.Tag = id
      AddHandler btn.Click, AddressOf ImageButton_Click
      ctrl.Children.Add(btn)

      If IconID.IsNotNull() AndAlso IconID = CStr(id) AndAlso Not isSelectedSet Then
        ' The panel's Tag, converted to Integer, is used as the index of the tab that holds the
        ' panel.
        IconTabs.SelectedIndex = CInt(ctrl.Tag)
        btn.Focus()
        isSelectedSet = True
      End If

    End Sub


  End Class
End Namespace
