Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports CynoDor.Win.Controls
Imports CynoDor.Win.Dialogs
Imports MessageBox = CynoDor.Win.Dialogs.MessageBox

' CynoDor.Win (005): its dialogs and controls run for real under Mono and Xvfb; a timer plays the user.
<Collection("WinForms")>
Public Class Part005_WinTests

    ''' <summary>Runs the body on its own UI thread and hands back what it threw.</summary>
    Friend Shared Sub OnUiThread(body As Action)
        Dim err As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    err = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Throw New Exception(err.ToString())
    End Sub

    ''' <summary>Each step gets the topmost shown form until it answers True; after 15 s the form is cancelled.</summary>
    Private Shared Sub Drive(ParamArray steps As Func(Of Form, Boolean)())
        Dim queue As New Queue(Of Func(Of Form, Boolean))(steps)
        Dim ticks = 0
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                ticks += 1
                                Dim top = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                                If top Is Nothing Then Return
                                If ticks > 150 Then top.DialogResult = DialogResult.Cancel : Return
                                If queue.Count > 0 AndAlso queue.Peek()(top) Then queue.Dequeue()
                                If queue.Count = 0 Then tm.Stop()
                            End Sub
        tm.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(f As Control, name As String) As T
        Return DirectCast(f.Controls.Find(name, True).First(), T)
    End Function

    ''' <summary>Clicks after the timer's tick has returned, so a dialog the click opens can be driven too.</summary>
    Private Shared Sub Click(f As Form, name As String)
        Dim b = f.Controls.Find(name, True).OfType(Of System.Windows.Forms.Button).FirstOrDefault()
        If b Is Nothing Then b = f.Controls.OfType(Of System.Windows.Forms.Button).First(Function(x) x.Text.Replace("&", "") = name)
        f.BeginInvoke(New Action(AddressOf b.PerformClick))
    End Sub

    <Fact>
    Public Sub ChooseDLG_SingleSelect_HandsBackValueAndIndex()
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        For Each v In {"Alpha", Nothing, "Beta", "Gamma"}
            dt.Rows.Add(If(v, CObj(DBNull.Value)))
        Next
        Dim value As String = Nothing, index = -1, ok = False
        OnUiThread(Sub()
                       Drive(Function(f)
                                 If Not TypeOf f Is ChooseDLG Then Return False
                                 Dim dlg = DirectCast(f, ChooseDLG)
                                 ' preselected from "Beta" (DBNull rows are left out)
                                 Assert.Equal(1, dlg.lsbItems.SelectedIndex)
                                 dlg.lsbItems.SelectedIndex = 2
                                 Click(f, "cmdOK")
                                 Return True
                             End Function)
                       ok = ChooseDLG.GetChooseDLG(dt.Rows, "Name", "Titel", "Wählen", value, index, "Beta")
                   End Sub)
        Assert.True(ok)
        Assert.Equal("Gamma", value)
        Assert.Equal(2, index)
    End Sub

    <Fact>
    Public Sub ChooseDLG_OnlyDbNull_ReturnsFalse()
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        dt.Rows.Add(DBNull.Value)
        Dim value As String = Nothing, index = 5
        Assert.False(ChooseDLG.GetChooseDLG(dt.Select(), "Name", "T", "t", value, index))
    End Sub

    <Fact>
    Public Sub ChooseDLG_MultiSelect_ReturnsAllChosen()
        Dim values() As String = Nothing, indices() As Integer = Nothing, ok = False
        OnUiThread(Sub()
                       Drive(Function(f)
                                 If Not TypeOf f Is ChooseDLG Then Return False
                                 Dim dlg = DirectCast(f, ChooseDLG)
                                 dlg.lsbItems.SetSelected(2, True)
                                 Click(f, "cmdOK")
                                 Return True
                             End Function)
                       ok = ChooseDLG.GetChooseDLG({"a", "b", "c"}, "T", "t", Nothing, 0, values, indices)
                   End Sub)
        Assert.True(ok)
        Assert.Equal({"a", "c"}, values)
        Assert.Equal({0, 2}, indices)
    End Sub

    <Fact>
    Public Sub ListChooser_MovesItemsAndReturnsChoice()
        Dim all As New List(Of String) From {"a", "b", "c"}
        Dim chosen As List(Of String) = Nothing, result As DialogResult
        OnUiThread(Sub()
                       Using dlg As New ListChooser(all, New List(Of String) From {"b"}, "Titel", "Alle", "Gewählt")
                           Drive(Function(f)
                                     Dim rest = Find(Of ListBox)(f, "lstRest")
                                     Assert.Equal({"a", "c"}, rest.Items.Cast(Of String))
                                     rest.SelectedItems.Add("c")
                                     Click(f, "btnInAuswahl")
                                     Click(f, "OK_Button")
                                     Return True
                                 End Function)
                           result = dlg.ShowDialog()
                           chosen = dlg.ChosenValues
                       End Using
                   End Sub)
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal({"b", "c"}, chosen)
    End Sub

    <Fact>
    Public Sub ValueEditDLG_CheckValueRejectsThenAccepts()
        Dim checkedValues As New List(Of String), value As String = Nothing, result As DialogResult
        OnUiThread(Sub()
                       Using dlg As New ValueEditDLG("alt", 0)
                           ' the start value stands in the field
                           Assert.Equal("alt", dlg.txtValue.Text)
                           AddHandler dlg.CheckValue, Sub(newValue As String, oldValue As String, ByRef ok As Boolean, ByRef handled As Boolean, ByRef msg As String)
                                                          checkedValues.Add(newValue & "|" & oldValue)
                                                          ok = newValue <> "" : handled = True : msg = "Bitte einen Wert eingeben"
                                                      End Sub
                           Drive(Function(f)
                                     dlg.txtValue.Text = "   "
                                     Click(f, "btnOk")
                                     Return True
                                 End Function,
                                 Function(f)
                                     ' the info box for the rejected value
                                     If f Is dlg Then Return False
                                     f.Close()
                                     Return True
                                 End Function,
                                 Function(f)
                                     If f IsNot dlg Then Return False
                                     dlg.txtValue.Text = " neu "
                                     Click(f, "btnOk")
                                     Return True
                                 End Function)
                           result = dlg.ShowDialog()
                           value = dlg.Value
                       End Using
                   End Sub)
        Assert.Equal({"|alt", "neu|alt"}, checkedValues)
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal("neu", value)
    End Sub

    <Fact>
    Public Sub MessageBox_Variants_ReturnTheClickedButton()
        Dim answers As New List(Of DialogResult), captions As New List(Of String)
        OnUiThread(Sub()
                       For Each answer In {"Yes", "No", "Cancel", "Retry"}
                           Drive(Function(f)
                                     captions.Add(f.Text)
                                     Click(f, answer)
                                     Return True
                                 End Function)
                           Select Case answer
                               Case "Yes" : answers.Add(MessageBox.ShowYesNo("Frage?", "Titel"))
                               Case "No" : answers.Add(MessageBox.ShowYesNo("Frage?"))
                               Case "Cancel" : answers.Add(MessageBox.ShowYesNoCancel("Frage?"))
                               Case "Retry" : answers.Add(MessageBox.ShowRetry("Nochmal?"))
                           End Select
                       Next
                   End Sub)
        Assert.Equal({DialogResult.Yes, DialogResult.No, DialogResult.Cancel, DialogResult.Retry}, answers.ToArray())
        ' Without a caption of its own a box is titled with the product's trademark.
        Assert.Equal({"Titel", "CynoDor", "CynoDor", "CynoDor"}, captions.ToArray())
    End Sub

    <Fact>
    Public Sub InOut_OpenFileDLG_ShowsFiltersAndReturnsFile()
        Dim dir = Path.Combine(Path.GetTempPath(), "p005_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file = Path.Combine(dir, "plan.txt")
        IO.File.WriteAllText(file, "x")
        Dim filters As String() = Nothing, title As String = Nothing, chosen As String = Nothing
        OnUiThread(Sub()
                       Drive(Function(f)
                                 title = f.Text
                                 Dim combos = f.Controls.OfType(Of System.Windows.Forms.ComboBox).ToList()
                                 filters = combos.SelectMany(Function(c) c.Items.Cast(Of Object)).Select(Function(o) o.ToString()).ToArray()
                                 combos.First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                 Click(f, "Open")
                                 Return True
                             End Function)
                       chosen = InOut.OpenFileDLG(dir, "Text|*.txt|Alle|*.*", "Plan öffnen")
                   End Sub)
        Directory.Delete(dir, True)
        Assert.Equal("Plan öffnen", title)
        Assert.Contains("Text", filters)
        Assert.Contains("Alle", filters)
        Assert.Equal(file, chosen)
    End Sub

    <Fact>
    Public Sub DocumentDLG_EditsRowAndBrowses()
        Dim dir = Path.Combine(Path.GetTempPath(), "p005_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        IO.File.WriteAllText(Path.Combine(dir, "alt.txt"), "x")
        Dim neu = Path.Combine(dir, "neu.txt")
        IO.File.WriteAllText(neu, "y")
        Dim dt As New DataTable("Dokumente")
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("Pfad")
        dt.Columns.Add("Bemerkung")
        dt.Columns.Add("Ende")
        dt.Rows.Add(1, "alt.txt", "erste", "")
        Dim docData As New DocumentDLG.DocumentData With {.Caption = "Dokumente (1)", .Path = dir, .Title = "Dokument",
            .Index = 0, .AllowEdits = True, .AllowDelete = True, .DTTableView = dt.DefaultView}
        Dim result As DialogResult
        OnUiThread(Sub()
                       Using dlg As New DocumentDLG(docData, Nothing, New List(Of String), "ID")
                           Drive(Function(f)
                                     If f IsNot dlg Then Return False
                                     Assert.Equal("alt.txt", Find(Of Control)(f, "txtFile").Text)
                                     dlg.EditableControls.First(Function(c) CStr(c.Tag) = "Bemerkung").Text = "geändert"
                                     Click(f, "BtnBrowse")
                                     Return True
                                 End Function,
                                 Function(f)
                                     If f Is dlg Then Return False
                                     f.Controls.OfType(Of System.Windows.Forms.ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = neu
                                     Click(f, "Open")
                                     Return True
                                 End Function,
                                 Function(f)
                                     If f IsNot dlg Then Return False
                                     Click(f, "btnOK")
                                     Return True
                                 End Function)
                           result = dlg.ShowDialog()
                       End Using
                   End Sub)
        Directory.Delete(dir, True)
        Assert.Equal(DialogResult.OK, result)
        ' stored relative to Path (Windows separators: on Linux a leading "/" stays)
        Assert.Equal("neu.txt", CStr(dt.Rows(0)("Pfad")).TrimStart("/"c))
        Assert.Equal("geändert", dt.Rows(0)("Bemerkung"))
    End Sub

    <Fact>
    Public Sub DocumentDLG_EmptyBooleanField_OpensUnchecked()
        Dim dt As New DataTable("Dokumente")
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("Pfad")
        dt.Columns.Add("Erledigt", GetType(Boolean))
        dt.Columns.Add("Ende")
        dt.Rows.Add(1, "", DBNull.Value, "")
        Dim docData As New DocumentDLG.DocumentData With {.Caption = "Dokumente", .Path = Path.GetTempPath(), .Title = "Dokument",
            .Index = 0, .AllowEdits = True, .AllowDelete = True, .DTTableView = dt.DefaultView}
        Dim shown = False, checkBoxes As New List(Of Boolean)
        OnUiThread(Sub()
                       Using dlg As New DocumentDLG(docData, Nothing, New List(Of String), "ID")
                           dlg.Show()
                           shown = dlg.Visible
                           checkBoxes.AddRange(dlg.EditableControls.OfType(Of CheckBox).Select(Function(c) c.Checked))
                       End Using
                   End Sub)
        ' the load must not stop at the empty field
        Assert.True(shown)
        Assert.Equal({False}, checkBoxes)
    End Sub

    <Fact>
    Public Sub BaseGrid_BoundTable_RaisesEvents_Sorts_RemembersWidths()
        Dim dt As New DataTable("Leitungen")
        dt.Columns.Add("RowID", GetType(Integer))
        dt.Columns.Add("Name")
        dt.Columns.Add("Laenge", GetType(Double))
        dt.Rows.Add(1, "Nord", 12.5)
        dt.Rows.Add(2, "Ost", 3.0)
        dt.Rows.Add(3, "Arm", 7.25)
        Dim log As New List(Of String)
        OnUiThread(Sub()
                       Using form As New Form With {.Size = New Size(400, 300)}
                           Dim grid As New BaseGrid(form.Font, Color.Black) With {.Dock = DockStyle.Fill, .HiddenColName = "RowID"}
                           form.Controls.Add(grid)
                           AddHandler grid.AddEvent, Sub(name) log.Add("add " & name)
                           AddHandler grid.RowEditEvent, Sub(i, key, name, row) log.Add("edit " & CStr(row("Name")))
                           AddHandler grid.RowDeleteEvent, Sub(i, row) log.Add("delete " & CStr(row("Name")))
                           grid.ColumnsList = New List(Of BaseGrid.Column) From {
                               New BaseGrid.Column With {.Name = "Name", .Alias = "Bezeichnung"}, New BaseGrid.Column With {.Name = "Laenge"}}
                           grid.DataSource = dt
                           form.Show()
                           Application.DoEvents()
                           Dim cols = grid.Grid.DisplayLayout.Bands(0).Columns
                           Assert.True(cols("RowID").Hidden)
                           Assert.Equal("Bezeichnung", cols("Name").Header.Caption)
                           grid.SortColKey = "Laenge"
                           grid.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending
                           Assert.Equal({"Nord", "Arm", "Ost"}, grid.Grid.Rows.Select(Function(r) CStr(r.Cells("Name").Value)))

                           grid.ButtonAdd.PerformClick()
                           grid.ActivateRow(3)
                           grid.TsmEdit.PerformClick()
                           grid.TsmDelete.PerformClick()
                           grid.AllowDelete = False
                           grid.TsmDelete.PerformClick()

                           cols("Name").Width = 123
                           grid.RememberColSize()
                           grid.DataSource = Nothing
                           grid.DataSource = dt
                           Assert.Equal(123, grid.Grid.DisplayLayout.Bands(0).Columns("Name").Width)
                       End Using
                   End Sub)
        Assert.Equal({"add Leitungen", "edit Arm", "delete Arm"}, log)
    End Sub

    <Fact>
    Public Sub BaseGridEditUC_ButtonsRaiseTheirEvents()
        Dim log As New List(Of String)
        OnUiThread(Sub()
                       Using form As New Form, uc As New BaseGridEditUC
                           form.Controls.Add(uc)
                           AddHandler uc.ButtonOkClick, Sub() log.Add("ok")
                           AddHandler uc.ButtonNewClick, Sub() log.Add("new")
                           AddHandler uc.ButtonDeleteClick, Sub() log.Add("delete")
                           AddHandler uc.Close, Sub() log.Add("close")
                           form.Show()
                           For Each b In {uc.btnNew, uc.btnDelete, uc.btnOk, uc.btnCancel}
                               b.PerformClick()
                           Next
                           Dim dt As New DataTable
                           dt.Columns.Add("Wert")
                           dt.Rows.Add(DBNull.Value)
                           uc.grd1.DataSource = dt
                           Assert.Equal("", uc.GetCellValue(uc.grd1.Rows(0), "Wert"))
                       End Using
                   End Sub)
        Assert.Equal({"new", "delete", "ok", "close"}, log)
    End Sub

    <Fact>
    Public Sub PictureAndHelpButton_ShowImagesAndCallHelp()
        Dim dir = Path.Combine(Path.GetTempPath(), "p005_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim helpExe = Path.Combine(dir, "CynoDorHelp.exe")
        IO.File.WriteAllText(helpExe, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Path.Combine(dir, "called.txt") & """" & vbLf)
        Process.Start("chmod", "+x """ & helpExe & """").WaitForExit()
        OnUiThread(Sub()
                       Using form As New Form, pb As New PictureButton, hb As New HelpButton
                           form.Controls.AddRange({pb, hb})
                           form.Show()
                           pb.StandardImage = PictureButton.PicIndex.Delete
                           Assert.NotNull(pb.Image)
                           pb.StandardImage = PictureButton.PicIndex.None
                           Assert.Null(pb.Image)
                           Assert.NotNull(hb.Image)
                           hb.HelpDirectory = dir
                           hb.HelpFileName = "CynoDor_Modul"
                           hb.TopicID = 4711
                           hb.PerformClick()
                       End Using
                   End Sub)
        Dim called = Path.Combine(dir, "called.txt")
        For i = 1 To 50
            If IO.File.Exists(called) AndAlso IO.File.ReadAllText(called).Contains("4711") Then Exit For
            Thread.Sleep(100)
        Next
        Dim args = IO.File.ReadAllText(called)
        Directory.Delete(dir, True)
        Assert.Contains("-Config CynoDor_Modul -TopicId 4711", args)
    End Sub

    ''' <summary>A print dialog of the kind callers derive from BasePrintDLG (no printer here: the constructor that sets no margins).</summary>
    Private Class PrintDLG
        Inherits BasePrintDLG
        Public Sub New()
            MyBase.New(Nothing)
            UltraPrintDocument1.DocumentName = "Kartei"
        End Sub
    End Class

    <Fact>
    Public Sub BasePrintDLG_PreviewToolsInGerman()
        Dim caption As String = Nothing, tools As New List(Of String)
        OnUiThread(Sub()
                       Using dlg As New PrintDLG
                           dlg.Show()
                           dlg.PerformLayout()
                           caption = dlg.Text
                           Dim strip = dlg.Controls.OfType(Of Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea).First()
                           tools.AddRange(strip.Items.Cast(Of ToolStripItem).Where(Function(i) i.Available).Select(Function(i) i.Text))
                       End Using
                   End Sub)
        Assert.Equal("Druckvorschau Kartei", caption)
        Assert.Contains("Drucken", tools)
        Assert.Contains("&Schließen", tools)
        Assert.DoesNotContain("Thumbnails", tools)
        Assert.DoesNotContain("Miniaturansicht", tools)
    End Sub

    <Fact>
    Public Sub ReportDLG_ShowsTheHandedReport()
        Dim source As Object = Nothing
        Dim doc As New CrystalDecisions.CrystalReports.Engine.ReportDocument With {.FileName = "Kartei.rpt"}
        Dim second = Path.Combine(Path.GetTempPath(), "p005_" & Guid.NewGuid().ToString("N") & ".rpt")
        IO.File.WriteAllText(second, "x")
        Dim shown As String = Nothing
        ' Mono's file dialog opens on the desktop folder and refuses to open anything where that folder is missing.
        Dim desktop = Environment.GetEnvironmentVariable("XDG_DESKTOP_DIR")
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Path.GetTempPath())
        Try
            OnUiThread(Sub()
                           Using dlg As New ReportDLG(doc)
                               dlg.Show()
                               dlg.InitReport()
                               source = dlg.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer).First().ReportSource
                               ' A second report through Datei > Öffnen; the stand-in loads no report, so loading it ends in its message.
                               Drive(Function(f)
                                         If f Is dlg Then Return False
                                         f.Controls.OfType(Of System.Windows.Forms.ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = second
                                         Click(f, "Open")
                                         Return True
                                     End Function,
                                     Function(f)
                                         If f Is dlg OrElse f.Text = "Bericht wählen" Then Return False
                                         shown = Find(Of Control)(f, "TbDetails").Text
                                         f.DialogResult = DialogResult.Cancel
                                         Return True
                                     End Function)
                               DirectCast(dlg.MainMenuStrip.Items(0), ToolStripMenuItem).DropDownItems(0).PerformClick()
                           End Using
                       End Sub)
        Finally
            Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop)
            IO.File.Delete(second)
        End Try
        Assert.Same(doc, source)
        Assert.Contains(Path.GetFileName(second), shown)
    End Sub

End Class
