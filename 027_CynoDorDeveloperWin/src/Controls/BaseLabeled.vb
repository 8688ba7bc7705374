Imports Infragistics.Win.UltraWinMaskedEdit
Imports Infragistics.Win.UltraWinEditors

Namespace Win.Controls
''' <summary>
''' Abstrakte Klasse bei der ein Windows Forms Control von einem Label beschriftet wird.
''' </summary>
''' <remarks>
''' Steuerelemente aller Eigenschaftenkarteien (z.B. CheckBox, DropDown usw.) sind 
''' sog. Kombinationsfelder. Sie bestehen aus einem Beschriftungstext (links oder oberhalb 
''' des Feldes) und einem rechteckigen Feld. Letzteres kann ein frei zu editierendes 
''' Text- oder ein zum druecken aufklappendes Combobox-Feld sein. Diese 
''' Kombinationsfelder können einzeln oder auch nebeneinander (links und rechts) gestellt 
''' werden. Soll auf die Beschriftung verzichtet werden, dann wird eine Breite von 0 angegeben. 
''' Die Gesamtbreite des Feldes ergibt sich als Summe aus Breite, Breite1 und Breite2.
''' Die Height- Angabe bezieht sich nur auf das rechteckige Feld. Wurde die Aktivierung des 
''' unbeschrifteten Feldes gewünscht, dann kann die Beschriftung dazu missbraucht werden. 
''' In diesem Fall sollte auf ein Text1 oder Text2 verzichtet werden.
'''   -----------------
''' 	 | text 1 | field |
'''   -----------------
''' </remarks>
Partial Friend Class BaseLabeled
    Inherits BaseControl

  Sub New()
    ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Docks to Fill only when the stored ControlDock item is exactly "Fill". Otherwise the layout
  ''' below sets the size.
  ''' </summary>
  Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
    MyBase.New(ctlInfo, karteiBL)

    ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()

    InitializeFonts()

    If Me.CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ControlDock) = "Fill" Then Me.Dock = DockStyle.Fill
  End Sub

  ''' <summary>
  ''' Both captions share the Label style from the database. The input control gets the Control
  ''' style when it is added.
  ''' </summary>
  Private Sub InitializeFonts()
    Dim font As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Label)

    Lbl1.Font = font.Font
    Lbl2.Font = font.Font
    Lbl1.ForeColor = font.ForeColor
    Lbl2.ForeColor = font.ForeColor
  End Sub

  ''' <summary>
  ''' Hier werden weitere Steuerelemente hinzugefügt, i. d. R. die Controls. Die Eigenschaften 
  ''' werden entsprechend den Vorgaben gesetzt.
  ''' </summary>
  Private Sub BaseLabeledControlAdded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ControlEventArgs) _
      Handles Me.ControlAdded


    'Wenn kein Control Info vorhanden ist, sofort raus
    If CtlInfo Is Nothing Then Exit Sub

    ' Stays 0 when the caption is on the left. With the caption on top it becomes one
    ' ZeilenAbstand, which is added to the box height.
    Dim ctlHeight As Short
    Dim addWidth As Short

    Dim newCtrl As Windows.Forms.Control = e.Control

    ' skip labels and picture buttons
    If TypeOf newCtrl Is System.Windows.Forms.Label OrElse TypeOf newCtrl Is CynoDor.Win.Controls.PictureButton Then Exit Sub

    'hide control if its height is 0
    If CtlInfo.Hoehe = 0 Then Me.Visible = False

    ' AutoSize is turned off so the widths and heights set below are not overridden by the
    ' control.
    newCtrl.AutoSize = False

    'hole Control-Font aus db
    Dim font As GcfStyleInfo.DeveloperFontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.Control)

    newCtrl.Dock = DockStyle.None
    newCtrl.Font = font.Font
    newCtrl.ForeColor = font.ForeColor

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'for MaskEditBox ForeColor is grayed twice so
    'ForeColorDisabled must be set to ForeColor
    Dim maskedControl As Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit = TryCast(newCtrl, UltraMaskedEdit)
    If Not maskedControl Is Nothing Then
      With maskedControl
        .Appearance.ForeColor = font.ForeColor
        .Appearance.ForeColorDisabled = font.ForeColor
      End With
    End If
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''

    'Weite am Spaltenabstand ausrichten
    newCtrl.Width = SpaltenAbstand * CtlInfo.Breite

    'Breite der Spalte0 (labels)
    Lbl1.Width = SpaltenAbstand * CtlInfo.Breite1

    'Spalte1 label only for Checkbox
    If Not CtlInfo.Typ = "CheckBox" Then
      Lbl2.Width = SpaltenAbstand * CtlInfo.Breite2
    Else
      ' For a CheckBox, Breite2 only decides whether Lbl2 is shown. A non-zero value sizes Lbl2 to
      ' Text2 instead of to a column multiple.
      If CtlInfo.Breite2 = 0 Then
        Lbl2.Width = 0
      Else
        'hier ein problem Width with  autosize
        Lbl2.Text = CtlInfo.Text2
        Lbl2.AutoSize = True
      End If
    End If

    ' Computed before the caption-position branch. The left-caption case adds Lbl1.Width later.
    ' Example: SpaltenAbstand 10, Breite 20, Breite1 8, Breite2 3 gives 200 + 30 + 80 = 310.
    addWidth = newCtrl.Width + Lbl2.Width

    Lbl1.Top = 0
    Lbl1.Left = 0

    'hoehe des controls -  hoehe bei multiline!
    newCtrl.Height = Me.KarteiBL.GetControlHeight(CtlInfo)

    'setze hoehe des label (Lbl1)
    Lbl1.Height = newCtrl.Height

    'Lable oben?
    If CtlInfo.Oben1 Then

      addWidth = Math.Max(Lbl1.Width, newCtrl.Width) + Lbl2.Width
      Lbl2.Top = ZeilenAbstand
      newCtrl.Top = ZeilenAbstand
      newCtrl.Left = 0
      Lbl2.Left = newCtrl.Width
      Lbl1.Height = ZeilenAbstand 'obere lable klein setzen
      ctlHeight = ZeilenAbstand

    Else 'lable liegt links

      Lbl2.Top = 0
      newCtrl.Top = 0
      newCtrl.Left = Lbl1.Width
      ' Lbl2 starts 2 pixels inside the right edge of the input control.
      Lbl2.Left = Lbl1.Width + newCtrl.Width - 2
      addWidth += Lbl1.Width
      Lbl1.Height = newCtrl.Height

    End If

    Lbl2.Height = newCtrl.Height

    Me.Width = addWidth

    'if multiline is necessary (edittext) should resize to correct size here
    If (CtlInfo.Hoehe > 1) Then
      Dim textbox As CynoDor.Win.Controls.TextBox = TryCast(newCtrl, CynoDor.Win.Controls.TextBox)
      If Not textbox Is Nothing Then
        With textbox
          .Multiline = True
          .Scrollbars = ScrollBars.Vertical
          'update correct height
          newCtrl.Height = KarteiBL.GetControlHeight(CtlInfo, True)
        End With
      End If

      If Not CtlInfo.Oben1 Then Lbl1.TextAlign = ContentAlignment.TopLeft
      Lbl2.TextAlign = ContentAlignment.TopLeft

    End If

    'Die Größe der Box muss dieselbe hoehe haben wie die des inputstuck
    If CtlInfo.Typ = "BrowseBox" OrElse CtlInfo.Typ = "BrowseFileBox" Then
      ' Browse boxes take the single-line height plus the top caption row, not the input control's
      ' own height.
      Me.Height = KarteiBL.GetControlHeight(CtlInfo) + ctlHeight
    Else
      Me.Height = newCtrl.Height + ctlHeight
    End If
    Lbl1.Text = CtlInfo.Text1
    Lbl2.Text = CtlInfo.Text2


    ' The 10-pixel padding is added after all positions and Me.Width are set, so it does not move
    ' anything. A width of 0 stays 0, so a suppressed caption stays hidden.
    If Lbl1.Width > 0 Then Lbl1.Width += 10
    If Lbl2.Width > 0 Then Lbl2.Width += 10
    'send lblf 1,2 to back, or they hide the control
    Lbl1.SendToBack()
    Lbl2.SendToBack()
  End Sub

  Friend Sub DockFill()
    Me.Dock = DockStyle.Fill
  End Sub

End Class
End Namespace
