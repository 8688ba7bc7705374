' Builds and drives the footer of a record-card dialog. Initialize takes a KarteiBL instance, lays
' out the buttons its flags allow and sets up record navigation. Every click handler then forwards
' its work to that same instance and shows any exception in a message, so Initialize must run
' before any button is used. Two events come back from the business object. DataPositionChanged
' refreshes the navigation state, and CloseDialog asks this control's owner, through CloseKartei,
' whether the parent form has been closed. Print, report, table and Excel actions first ask
' whether they apply to the current record or to all records.
#Region "Imports..."
Imports Infragistics.Win.UltraWinGrid
Imports CynoDor.Developer.Win.Dialogs

Imports CynoDor.Contracts.Developer
Imports CynoDor.Win.Controls
#End Region

Namespace Win.Controls

''' <summary>
''' Footer control that places the buttons and forwards each user action to the KarteiBL instance
''' passed to Initialize.
''' </summary>
Friend Class KarteiButtons

#Region "Declarations"

     ''' <summary>
     ''' Declared WithEvents so that the Handles clauses for CloseDialog and DataPositionChanged
     ''' attach to whatever instance Initialize assigns.
     ''' </summary>
     Private WithEvents _karteiBL As KarteiBL
     ''' <summary>
     ''' Raised by OK, Close and Delete, and when the business object raises CloseDialog. The
     ''' subscriber is expected to close the parent form, and CloseDialogHandler checks that by
     ''' reading the form's DialogResult.
     ''' </summary>
     Friend Event CloseKartei()

#End Region

#Region "Properties"
#End Region

#Region "Public Methods"

     ''' <summary>
     ''' Stores the business object, lays out the buttons, shows the record count next to the
     ''' position box and starts navigation at the first record (position 0, shown as 1).
     ''' </summary>
     Friend Sub Initialize(ByVal bl As KarteiBL)
          ApplicationInfoDev.GetInfo.Debug.Write("BEGIN", "KarteiButtons Initialize")

          _karteiBL = bl

          InitButtons()
          lblDataCount.Text = "/ " & _karteiBL.DataCount.ToString
          InitNavigation(0)

          ApplicationInfoDev.GetInfo.Debug.Write("BEGIN", "KarteiButtons Initialize")
     End Sub

#End Region

#Region "Private Methods"

     ''' <summary>
     ''' Rebuilds both footer panels from scratch. Buttons go into one row if they fit beside the
     ''' main buttons, otherwise into a second panel below, and the control's height follows that
     ''' choice.
     ''' </summary>
     Private Sub InitButtons()
          Dim left As Integer = 4

          Dim panelButtons As Integer = 2
          Dim buttonsToPanel As New ArrayList
          ' Clearing both panels and re-adding the separator line and help button first keeps a
          ' repeated call from adding controls twice.
          pnlFooter.Controls.Clear()
          pnlFooter.Controls.Add(linFooter)
          pnlFooter2.Controls.Clear()
          pnlFooter.Controls.Add(btnHelp)

          btnHistory.Visible = _karteiBL.HasHistory

          ' OK and Apply, and Delete if the dialog allows it, are placed only for editable data;
          ' Close is always placed after them. Each button advances left by its width plus a 2 px
          ' gap.
          If _karteiBL.IsReadOnly = False Then
               btnOK.Left = left
               left += btnOK.Width + 2
               pnlFooter.Controls.Add(btnOK)

               btnApply.Left = left
               left += btnApply.Width + 2
               pnlFooter.Controls.Add(btnApply)

               If _karteiBL.DlgInfo.Deletable = True Then
                    btnDelete.Left = left
                    left += btnDelete.Width + 2
                    pnlFooter.Controls.Add(btnDelete)
               End If
          End If

          btnClose.Left = left
          left += btnClose.Width + 2
          pnlFooter.Controls.Add(btnClose)

          ' The secondary buttons are measured from x = 2 as if they sat alone. Their final offset
          ' depends on which panel they end up in.
          Dim leftPanel As Integer = panelButtons

          buttonsToPanel.Add(btnShowMinus)
          If _karteiBL.ShowInMapIsActive = True Then buttonsToPanel.Add(btnShow)
          buttonsToPanel.Add(btnShowPlus)
          buttonsToPanel.Add(btnPrint)
          '04.09.2012 Neu Report
          If _karteiBL.DlgInfo.HasReport = True Then buttonsToPanel.Add(btnReport)
          buttonsToPanel.Add(btnTables)
          buttonsToPanel.Add(btnExcel)
          buttonsToPanel.Add(btnHistory)
          ' The navigation bar is only offered when there is more than one record to move between.
          If _karteiBL.DataCount > 1 Then buttonsToPanel.Add(pnlNavBar)

          For Each control As Control In buttonsToPanel
               control.Left = leftPanel
               leftPanel += control.Width + 2
          Next

          ' Example: OK, Apply and Close at 75 px each give left = 4 + 3 × 77 = 235. Six 24 px
          ' buttons give leftPanel = 2 + 6 × 26 = 158. With a width of 500 and a 24 px help
          ' button, 500 − 235 − 24 − 10 = 231 is greater than 158, so they share the first row.
          If Me.Width - left - btnHelp.Width - 10 > leftPanel Then
               ' The Tag stores the layout decision, False for one row and True for two, and is
               ' read back below to set visibility and height.
               pnlFooter2.Tag = False

               For Each control As Control In buttonsToPanel
                    ' In the single-row case each secondary control shifts right by the width used
                    ' for the main buttons. With the example above, the first one lands at 237.
                    control.Left = control.Left + left
                    pnlFooter.Controls.Add(control)
               Next

               pnlNavBar.Dock = DockStyle.None


          Else
               pnlFooter2.Tag = True

               For Each control As Control In buttonsToPanel
                    ' In the two-row case the controls keep their measured positions plus 2 px
                    ' inside the second panel. The navigation bar docks to its right edge.
                    control.Left = control.Left + 2
                    pnlFooter2.Controls.Add(control)
               Next

               pnlNavBar.Dock = DockStyle.Right
               pnlFooter2.Controls.Add(linFooter2)
               linFooter2.Dock = DockStyle.Top

          End If

          ' The help button is right-aligned in the first panel with a 6 px margin, whatever the
          ' layout.
          btnHelp.Left = pnlFooter.Width - btnHelp.Width - 6
          Dim isTall As Boolean = CBool(pnlFooter2.Tag)
          pnlFooter2.Visible = isTall
          If isTall = True Then
               ' Control height is one or two panel heights, so the owner's layout must allow for
               ' either.
               Me.Height = pnlFooter.Height + pnlFooter2.Height
          Else
               Me.Height = pnlFooter.Height
          End If

          ' The help button takes its directory, file, topic and version from the business object.
          Dim helpFile As KarteiBL.HelpFileStruct = _karteiBL.GetHelpFile
          btnHelp.HelpDirectory = helpFile.HelpDirectory
          btnHelp.HelpFileName = helpFile.FileName
          btnHelp.TopicID = helpFile.TopicId
          btnHelp.Version = helpFile.Version

     End Sub

     ''' <summary>
     ''' Answers the business object's CloseDialog request through the ByRef flag. The flag is True
     ''' only if a CloseKartei subscriber set the parent form's DialogResult to something other than
     ''' None.
     ''' </summary>
     Private Sub CloseDialogHandler(ByRef closed As Boolean) Handles _karteiBL.CloseDialog

          Try
               closed = False

               RaiseEvent CloseKartei()

               If Not Me.ParentForm.DialogResult = DialogResult.None Then
                    closed = True
               End If
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try

     End Sub

     ''' <summary>
     ''' Printing renders the business object's print table as a PDF and supplies nested data on
     ''' demand through PrtGetSubDataSet.
     ''' </summary>
     Private Sub BtnPrintClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
          Dim all As Boolean
          Try
               If AskActiveOrAll(CynoDor.Resources.Resources.DLG_0230, all) Then

                    Dim dt As DataTable = _karteiBL.PrintData(all)
                    If dt Is Nothing = False Then

                         Dim print As New PrintDataTablePdf(dt)
                         AddHandler print.GetSubDataSet, AddressOf PrtGetSubDataSet
                         print.Print()

                    End If

                    ' PrintCloseData runs whenever the user confirmed the scope, even if no table
                    ' came back. An exception thrown earlier skips it.
                    _karteiBL.PrintCloseData()
               End If
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' Chooses one of three report paths. First is an external program configured as a control
     ''' with Trigger=9000 for this dialog. Second is the MapAndReport executable when the dialog
     ''' defines a report file. Otherwise a Crystal report file is chosen by the user.
     ''' </summary>
     Private Sub BtnReportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReport.Click
          ' The filter string is built from the dialog ID. If any control info matches, only the
          ' first one is used and the method ends after launching it.
          Dim cntrlInfos As IGcfControlInfo() = _karteiBL.Gcf.GetControlInfos(String.Format("DialogID={0} AND Trigger=9000", _karteiBL.DlgInfo.ID)).ToArray
          If cntrlInfos.IsNotEmpty = True Then
               Try
                    Dim assemblyFile As String = cntrlInfos.First.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Funktion)
                    Dim reportKey As String = cntrlInfos.First.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.FunktionArgument)
                    ' The current selection is written out from the dialog's table before the
                    ' external program starts, so that program can read it.
                    _karteiBL.DataGIS.CreateSelectionMiFromTable(_karteiBL.GetSelectionNameCurrent, _karteiBL.DlgInfo.Tabelle)
                    Process.Start(assemblyFile, reportKey)
                    _karteiBL.FetchfirstcfgAdresse()
               Catch ex As Exception
                    CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
               End Try
               Exit Sub
          End If

          Dim reportFile As String = _karteiBL.DlgInfo.GetReportItemValue(IGcfDialogInfo.ReportItemType.ReportFile)
          ' Both the report configuration and its report-file entry must be non-empty to take the
          ' MapAndReport path.
          If _karteiBL.DlgInfo.Report.IsNotEmpty AndAlso reportFile.IsNotEmpty Then
               Try
                    Dim reportFullPath As String = IO.Path.Combine(GetDefaultReportPath, reportFile)
                    Dim all As Boolean = Nothing

                    If IO.File.Exists(reportFullPath) AndAlso AskActiveOrAll(CynoDor.Resources.Resources.DLG_0231, all) Then
                         ' MapAndReport exports the chosen records, and the directory of the
                         ' resulting DbPath becomes the output argument for the viewer.
                         Dim mapAndReport As New MapAndReport(all, _karteiBL)
                         mapAndReport.Export()
                         Dim sourceFile As String = mapAndReport.DbPath
                         Dim beim1Aufruf As Boolean = _karteiBL.DlgInfo.GetReportItemValue(IGcfDialogInfo.ReportItemType.ViewerUnload).ConvertTo(Of Boolean)(True)
                         Dim aufloesung As Integer = _karteiBL.DlgInfo.GetReportItemValue(IGcfDialogInfo.ReportItemType.Dpi).ConvertTo(Of Integer)(300)
                         Dim dbFull As Boolean = _karteiBL.DlgInfo.GetReportItemValue(IGcfDialogInfo.ReportItemType.ViewerUnload).ConvertTo(Of Boolean)(True)
                         Dim version As String = _karteiBL.DlgInfo.GetReportItemValue(IGcfDialogInfo.ReportItemType.Version)
                         ' Example: with report C:\R\a.rpt, data file C:\T\x.db, 300 dpi and both
                         ' flags True, the arguments are -t "C:\R\a.rpt" -o "C:\T" -i 300 -c:True
                         ' -q:True.
                         Dim arguments As String = String.Format("-t ""{0}"" -o ""{1}"" -i {2} -c:{3} -q:{4}", _
                                                            reportFullPath, IO.Path.GetDirectoryName(sourceFile), aufloesung, beim1Aufruf, dbFull)
                         Dim startInfo As New ProcessStartInfo(IO.Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "CynoDor.MapAndReport.exe"), arguments)
                         Process.Start(startInfo)
                    End If

               Catch ex As Exception
                    CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
               End Try
               _karteiBL.FetchfirstcfgAdresse()
          Else

               ' Declared outside the Try so that Finally can release the report document and
               ' delete the exported data file.
               Dim sourceFile As String = Nothing
               Dim reportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing

               Try
                    ' GetReportFileName returns a temp copy of the chosen report, or an empty
                    ' string if the dialog is cancelled. An empty string fails File.Exists, so
                    ' nothing else happens.
                    Dim reportFullPath As String = GetReportFileName(True)
                    Me.ParentForm.Cursor = Cursors.WaitCursor

                    If IO.File.Exists(reportFullPath) Then
                         Dim all As Boolean
                         If AskActiveOrAll(CynoDor.Resources.Resources.DLG_0231, all) Then

                              ' Lets the cursor change and the closed selector dialog repaint
                              ' before the report data is built.
                              Application.DoEvents()

                              Dim rep As New Report(all, reportFullPath, _karteiBL)
                              sourceFile = rep.DbPath
                              reportDocument = rep.ReportDocument
                              ' The viewer is modal and disposed by Using. The ReportDocument it
                              ' shows is closed and disposed separately in Finally.
                              Using report As New CynoDor.Win.Dialogs.ReportDLG(reportDocument)
                                   report.InitReport()
                                   _karteiBL.FetchfirstcfgAdresse()
                                   report.ShowDialog()
                              End Using
                         End If
                    End If

               Catch ex As Exception
                    CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
               Finally
                    If reportDocument Is Nothing = False Then
                         reportDocument.Close()
                         reportDocument.Dispose()
                         reportDocument = Nothing
                    End If
                    Try
                         ' Errors while deleting the temporary data file are ignored, so the
                         ' cursor reset below always runs.
                         If sourceFile Is Nothing = False Then CynoDor.Shared.Tools.InOut.FileDelete(sourceFile)
                    Catch
                    End Try

                    _karteiBL.FetchfirstcfgAdresse()
                    Me.ParentForm.Cursor = Cursors.Default
               End Try
          End If
     End Sub


     Private Sub BtnTablesClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTables.Click
          Try
               BrowseTables()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' Shows the browse tables in a non-modal grid viewer that keeps its own reference to the GIS
     ''' data object.
     ''' </summary>
     Private Sub BrowseTables()
          Dim all As Boolean
          If AskActiveOrAll(CynoDor.Resources.Resources.DLG_0232, all) Then
               Dim bt As List(Of KarteiBL.BrowseTable) = Nothing
               ' CreateBrowseTables fills bt through its ByRef argument and returns False when
               ' there is nothing to show.
               If _karteiBL.CreateBrowseTables("Tabellen", all, bt) Then
                    Dim dataSet As DataSet = _karteiBL.GetBrowseTables(bt, False)
                    Dim data As New CynoDor.Win.Dialogs.DataGridViewer(dataSet, _karteiBL.DataGIS)
                    data.Show()
               End If
          End If
     End Sub

     Private Sub BtnExcelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
          Try
               Dim bt As List(Of KarteiBL.BrowseTable) = Nothing

               Dim sheetsName As New List(Of String)
               Dim all As Boolean
               If AskActiveOrAll(CynoDor.Resources.Resources.DLG_0233, all) Then
                    If _karteiBL.CreateBrowseTables("Excel Export", all, bt) Then
                         ' Only browse tables not marked Hide become sheets. Each sheet is named
                         ' after the table's SelName and exported through the GIS data object.
                         sheetsName.AddRange(From _bt As KarteiBL.BrowseTable In bt Where _bt.Hide = False Select _bt.SelName)

                         Dim excel As CynoDor.Shared.Tools.Xlsx.XlsxExporter = New CynoDor.Shared.Tools.Xlsx.XlsxExporter()
                         excel.Add(_karteiBL.DataGIS.ExportData(sheetsName))

                         excel.OpenFile()
                    End If
               End If

          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     Private Sub BtnShowPlusClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowPlus.Click
          Try
               _karteiBL.ShowPlus()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' Shows the current record on the map. Where showing all records is possible, the user picks
     ''' the scope first, and cancelling that choice aborts.
     ''' </summary>
     Private Sub BtnShowClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShow.Click
          Try
               ' Nothing gives the enum's default value. It is replaced only when the user asks
               ' for all records.
               Dim showInMapType As KarteiBL.ShowInMapType = Nothing
               If _karteiBL.ShowInMapAllIsActive = True Then
                    Dim markAll As Boolean
                    If AskActiveOrAll(CynoDor.Resources.Resources.DLG_0234, markAll) Then
                         If markAll = True Then showInMapType = KarteiBL.ShowInMapType.AllRecords
                    Else
                         Exit Sub
                    End If
               End If

               _karteiBL.ShowInMap(showInMapType)
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     Private Sub BtnShowMinusClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowMinus.Click
          Try
               _karteiBL.ShowMinus()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' OkClicked can veto closing through its ByRef cancel flag. Resetting the parent's
     ''' DialogResult to None keeps the form open in that case and after any exception.
     ''' </summary>
     Private Sub BtnOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
          Try
               Dim cancel As Boolean
               _karteiBL.OkClicked(cancel)
               If cancel = True Then
                    Me.ParentForm.DialogResult = DialogResult.None
               Else
                    btnOK.DialogResult = DialogResult.OK
                    ' CloseKartei is raised before the parent's DialogResult becomes OK, so
                    ' subscribers still see the form open.
                    RaiseEvent CloseKartei()
                    Me.ParentForm.DialogResult = DialogResult.OK
               End If

          Catch ex As Exception
               Me.ParentForm.DialogResult = DialogResult.None
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' Apply saves without closing and tags the save with ApplyClick as its origin.
     ''' </summary>
     Private Sub BtnApplyClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
          Dim saveDataArgs As New IKarteiBl.SaveDataEventArgs()
          Try
               Me.ParentForm.Cursor = Cursors.WaitCursor

               saveDataArgs.SenderFunction = IKarteiBl.SenderFunctionEnum.ApplyClick

               _karteiBL.ApplyData(saveDataArgs)
               ' The change flag is cleared even when the save was cancelled. The new-record flag
               ' is cleared only when the save went through.
               _karteiBL.ObjectHasChanged = False
               If saveDataArgs.Cancel = False Then
                    _karteiBL.AddNewDialogBoxData = False
               End If

          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          Finally
               Me.ParentForm.Cursor = Cursors.Default
          End Try
     End Sub

     Private Sub BtnCloseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
          Try
               ' DlgClose is set before CloseKartei, so the business object knows the close was
               ' requested by the user.
               _karteiBL.DlgClose = True
               RaiseEvent CloseKartei()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     Private Sub BtnDeleteClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
          Try
               DeleteData()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' Asks for confirmation using a message that includes the table name. CloseKartei is raised
     ''' only if DeleteClicked did not already close the dialog.
     ''' </summary>
     Private Sub DeleteData()
          Dim msg As String
          Dim closed As Boolean = False
          msg = CynoDor.Resources.Resources.DLG_0227
          msg = String.Format(msg, _karteiBL.DlgInfo.Tabelle)

          If CynoDor.Win.Dialogs.MessageBox.ShowYesNo(msg) = DialogResult.Yes Then
               _karteiBL.DeleteClicked(closed)
               If closed = False Then
                    RaiseEvent CloseKartei()
               End If
          End If
     End Sub

     ''' <summary>
     ''' Shows the 1-based position and enables the buttons for the zero-based index. Example: with
     ''' DataCount 5 the last index is 4, so at index 4 Next and Last are disabled, at 0 First and
     ''' Prev are disabled, and between them all four are enabled.
     ''' </summary>
     Private Sub InitNavigation(ByVal currentDataPosition As Integer)
          Try
               txtDataPosition.Text = CStr(currentDataPosition + 1)

               Dim lastDataPosition As Integer = _karteiBL.DataCount - 1

               ' With exactly one record every navigation button is disabled.
               If lastDataPosition = 0 Then
                    btnNavFirst.Enabled = False
                    btnNavPrev.Enabled = False
                    btnNavNext.Enabled = False
                    btnNavLast.Enabled = False
               Else
                    If currentDataPosition >= lastDataPosition Then
                         btnNavFirst.Enabled = True
                         btnNavPrev.Enabled = True
                         btnNavNext.Enabled = False
                         btnNavLast.Enabled = False
                    ElseIf currentDataPosition > 0 Then
                         btnNavFirst.Enabled = True
                         btnNavPrev.Enabled = True
                         btnNavNext.Enabled = True
                         btnNavLast.Enabled = True
                    Else
                         btnNavFirst.Enabled = False
                         btnNavPrev.Enabled = False
                         btnNavNext.Enabled = True
                         btnNavLast.Enabled = True
                    End If
               End If
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try

     End Sub

     ''' <summary>
     ''' Keeps the position box and buttons in step whenever the business object moves, including
     ''' moves started by these buttons.
     ''' </summary>
     Private Sub DataPositionChanged(ByVal currentDataPosition As Integer) Handles _karteiBL.DataPositionChanged
          InitNavigation(currentDataPosition)
     End Sub

     Private Sub BtnNavFirstClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavFirst.Click
          Try
               _karteiBL.FetchFirstRecord()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     Private Sub BtnNavPrevClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavPrev.Click
          Try
               _karteiBL.FetchPrevRecord()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     Private Sub BtnNavNextClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavNext.Click
          Try
               _karteiBL.FetchNextRecord()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     Private Sub BtnNavLastClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavLast.Click
          Try
               _karteiBL.FetchLastRecord()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' Both leaving the box and pressing Enter jump to the typed position, so one entry can
     ''' trigger two fetches.
     ''' </summary>
     Private Sub TxtDataPositionValidated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDataPosition.Validated
          GoToTxtDataPosition()
     End Sub

     Private Sub TxtDataPositionKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDataPosition.KeyUp
          If (e.KeyCode = Keys.Enter) OrElse (e.KeyCode = Keys.Return) Then
               GoToTxtDataPosition()
          End If
     End Sub

     Private Sub GoToTxtDataPosition()
          Try
               ' Converts the 1-based text to a zero-based index, so "3" fetches index 2.
               ' Non-numeric text makes Parse throw, and the error is shown as a message.
               Dim newPosition As Integer = Integer.Parse(txtDataPosition.Text) - 1
               _karteiBL.FetchRecord(newPosition)
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

     ''' <summary>
     ''' Returns False only when the user cancels the selector. With more than one record, the first
     ''' radio option means the current record only, and any other choice sets alle to True. With
     ''' one record or none, no dialog appears and the current record is used.
     ''' </summary>
     Private Function AskActiveOrAll(ByVal title As String, ByRef alle As Boolean) As Boolean
          If _karteiBL.DataCount > 1 Then
               Dim customDLG As New CurrentOrAllSelectorDLG With {.Text = title}
               If customDLG.ShowDialog() = DialogResult.OK Then
                    If customDLG.rdo1.Checked Then
                         alle = False
                    Else
                         alle = True
                    End If
               Else
                    Return False
               End If
          Else
               alle = False
          End If
          Return True
     End Function

     ''' <summary>
     ''' Relays the PDF printer's request for child data to the business object, which fills the
     ''' ByRef lists ds and hideTables for the given row.
     ''' </summary>
     Private Sub PrtGetSubDataSet(ByVal sourceSelname As String, _
                                  ByVal row As DataRow, _
                                  ByRef ds As List(Of KarteiBL.PrintInfo), _
                                  ByVal rowIndex As Integer, _
                                  ByRef hideTables As List(Of String))

          Try
               _karteiBL.PrintSubDataSet(sourceSelname, row, ds, rowIndex, hideTables)
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try

     End Sub

     ''' <summary>
     ''' Uses the Report folder under the application path when the Allgemein/DefaultFormPath
     ''' setting is True. Otherwise it reads ReportPfad, with that same folder as the fallback value
     ''' passed to the ini reader.
     ''' </summary>
     Private Function GetDefaultReportPath() As String
          Dim useAppPath As Boolean = ApplicationInfoDev.GetInfo.Ini.GetBoolean("Allgemein", "DefaultFormPath", False)
          If useAppPath = True Then
               Return IO.Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "Report\")
          Else
               Return ApplicationInfoDev.GetInfo.Ini.GetString("Allgemein", "ReportPfad", IO.Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "Report\"))
          End If
     End Function

     ''' <summary>
     ''' Starts from the configured default report, lets the user pick a file if asked, and returns
     ''' a copy in the temp directory so the original is not opened directly.
     ''' </summary>
     Private Function GetReportFileName(ByVal showDialog As Boolean) As String
          Dim path As String = GetDefaultReportPath()

          Dim fileName As String = Report.ReportGetDefaultFileName(path, _karteiBL.Gcf)

          ' When a default report exists, the file dialog opens in that report's own folder rather
          ' than the configured report path.
          If String.IsNullOrEmpty(fileName) = False Then path = IO.Path.GetDirectoryName(fileName)

          If showDialog = True Then
               Dim ofd As New OpenFileDialog
               ofd.InitialDirectory = path
               ofd.FileName = IO.Path.GetFileNameWithoutExtension(fileName)
               ofd.Filter = CynoDor.Resources.Resources.DLG_0228
               ofd.Title = CynoDor.Resources.Resources.DLG_0229

               If ofd.ShowDialog() = DialogResult.OK Then
                    fileName = ofd.FileName
               Else
                    ' A cancelled dialog yields an empty string, which fails File.Exists below and
                    ' is returned unchanged.
                    fileName = ""
               End If
          End If

          If IO.File.Exists(fileName) Then
               Dim fi As New IO.FileInfo(fileName)
               fileName = IO.Path.Combine(IO.Path.GetTempPath(), fi.Name)
               ' The copy overwrites any earlier temp copy with the same file name.
               fi.CopyTo(fileName, True)

               ' Remembers the chosen folder, with a trailing backslash, and the full report path,
               ' so the next call starts there.
               ApplicationInfoDev.GetInfo.Ini.WriteString("Allgemein", "ReportPfad", fi.Directory.FullName & "\")
               ApplicationInfoDev.GetInfo.Ini.WriteString(_karteiBL.Gcf.AppName, "ReportKarteikarte", fi.FullName)
          End If

          Return fileName
     End Function

     Private Sub BtnHistoryClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistory.Click
          Try
               _karteiBL.ShowHistory()
          Catch ex As Exception
               CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
          End Try
     End Sub

#End Region

End Class
End Namespace
