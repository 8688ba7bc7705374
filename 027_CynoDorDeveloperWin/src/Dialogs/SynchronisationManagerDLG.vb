' Drives a dialog where the user exports a group's synchronisation data, or imports or discards an
' export that is waiting. When the dialog opens, Initialize may create an unsaved export row. Each
' selected grid row passes through SwitchButton, which decides which buttons and context-menu
' entries are available. Export, import and discard each resolve the program name and config file
' through GetGruppenParameter, then hand off to ApplicationInfoWin with SetStatusText as the
' progress callback. State shared by these methods is the group-to-SyncID dictionary and
' _exportSynchRow. CleanUp deletes _exportSynchRow unless a successful export saved it and cleared
' the field first.
Imports CynoDor.Data.ADO
Imports CynoDor.Data.Tables.User
Imports CynoDor.Win.Controls
Imports System.IO
Imports CynoDor.Win.Dialogs
Imports CynoDor.Project.Management.[Shared].Extensions

Namespace Dialogs
Public Class SynchronisationManagerDLG

    ''' <summary>
    ''' Chooses which branch StarteImportOderVerwerfen runs: Import runs the synchronisation import,
    ''' Verwerfen asks for confirmation and then discards the export.
    ''' </summary>
    Private Enum ImportType As Byte
        Import = 0
        Verwerfen = 1
    End Enum
    Private _exportGruppe As String
    Private _syncGruppenDt As DataTable
    ''' <summary>
    ''' Maps a group name to a SyncID. A value of 0 lets Initialize create an export row and lets
    ''' SwitchButton offer import for that group.
    ''' </summary>
    Private _mgruppenSyncIdStarttable As Dictionary(Of String, Long)
    ''' <summary>
    ''' Export row built by Initialize but not saved. SwitchButton enables export only while this
    ''' row is the active grid row. A successful export sets it to Nothing, and RemoveDummyExportRow
    ''' deletes it in every other case.
    ''' </summary>
    Private _exportSynchRow As CynoDor.Data.Tables.User.Syncronisationsverwaltung.SyncManagerRow
    Private _syncBL As SynchronisationsBL

    Sub New()
        'This call is required by the designer.
        InitializeComponent()

        Try
            'Set help directory and version
            Me.btnHelp.HelpDirectory = CynoDor.ApplicationInfoDev.GetInfo.HelpDirectory
            Me.btnHelp.Version = CynoDor.ApplicationInfoDev.GetInfo.HelpVersion
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Initialize needs a dictionary that contains exportgruppe whenever exportgruppe is not empty,
    ''' because it reads that key directly.
    ''' </summary>
    Sub New(exportgruppe As String, syncGruppen As DataTable, user As String, ByRef gruppenSyncIdStarttable As Dictionary(Of String, Long))
        Me.New()
        Me.Initialize(exportgruppe, syncGruppen, user, gruppenSyncIdStarttable)
    End Sub

    ''' <summary>
    ''' Creates the business object on first use and reuses it afterwards; only the protocol file
    ''' names are read from it.
    ''' </summary>
    Private ReadOnly Property SyncBL() As SynchronisationsBL
        Get
            If _syncBL Is Nothing Then
                _syncBL = New SynchronisationsBL
            End If
            Return _syncBL
        End Get
    End Property

    Private Sub Initialize(exportgruppe As String, syncGruppen As DataTable, user As String, ByRef gruppenSyncIdStarttable As Dictionary(Of String, Long))
        ' Starts with import and discard turned off and export visible, so no action is offered
        ' until a grid row is activated.
        SwitchButtonImportVerwerfen(False)
        btnProtokoll.Enabled = False
        Me._exportSynchRow = Nothing

        Call SetProgressbar(False)
        Me._exportGruppe = exportgruppe
        Me._mgruppenSyncIdStarttable = gruppenSyncIdStarttable
        Me.SynchronControl.Initialize()

        Dim SyncDataTable As CynoDor.Data.Tables.User.Syncronisationsverwaltung

        SyncDataTable = Me.SynchronControl.Syncronisationsverwaltung
        Me._syncGruppenDt = syncGruppen

        Dim mSyncID As Long
        Dim CreateEnabled As Boolean = False
        Dim pfad As String

        ' An empty group means there is nothing to export. Otherwise the Dictionary indexer throws
        ' if the group is missing, and only a stored SyncID of 0 permits a new export.
        If exportgruppe <> "" Then
            mSyncID = Me._mgruppenSyncIdStarttable(exportgruppe)
            If mSyncID = 0 Then
                CreateEnabled = True
            End If
        End If

        If CreateEnabled Then
            Dim errMsg As String = ""
            Dim UserDefPath As String = CynoDor.ApplicationInfoDev.GetInfo.ProjektManagementDataStoreBL.GetUser(user).GetUserMetaDataValue(CynoDor.Project.ManagementData.UserMetaDataKey.SyncExportPath)

            ' If the user has a stored export path, the path chooser is turned off and that path
            ' is used; otherwise the user may pick a path, starting from the table's default for
            ' the group.
            Me.SynchronControl.EnablePathSelect = UserDefPath.IsEmpty

            pfad = If(UserDefPath.IsNotEmpty, UserDefPath, SyncDataTable.GetDefaultPath(exportgruppe))
            Me._exportSynchRow = SyncDataTable.CreateNewSyncManagerRow(errMsg)
            If Me._exportSynchRow IsNot Nothing Then
                Me._exportSynchRow.Gruppe = exportgruppe
                Me._exportSynchRow.ExportDatum = Date.Now
                ' The time string comes from ExportDatum, so the two columns always describe the
                ' same moment.
                Me._exportSynchRow.ExportZeit = Me._exportSynchRow.ExportDatum.ToShortTimeString
                Me._exportSynchRow.Benutzer = user
                Me._exportSynchRow.ExportVerzeichnis = pfad
                Me.SynchronControl.Refresh()
            End If
        Else
            Me.btnExport.Enabled = False
        End If
        ' Activating the first row fires the row-select handling, which sets the initial button
        ' state through SwitchButton.
        Me.SynchronControl.ActivateFirstGridRow()
    End Sub

    Private Sub OkButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSchliessen.Click
        Try
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub BtnExportClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnExport.Click
        Try
            Dim ApplicationPath As String = Nothing
            Dim ConfigPath As String = Nothing
            Dim ApplicationName As String = Nothing
            Dim sdt As CynoDor.Data.Tables.User.Syncronisationsverwaltung
            Dim mUserName As String

            sdt = Me.SynchronControl.Syncronisationsverwaltung

            mUserName = Me._exportSynchRow.ExportVerzeichnis
            ' Stops before any work if the chosen export folder is blank or does not exist. The
            ' warning shows the folder, and the export button is not changed.
            If (mUserName.Trim = "" OrElse Not Directory.Exists(mUserName)) Then
                MessageBox.ShowInfo(String.Format(CynoDor.Resources.Resources.WRN_0015, mUserName))
                Exit Sub
            End If

            Dim InfoWin As CynoDor.ApplicationInfoWin
            Dim pfadedt As DataTable

            InfoWin = CynoDor.ApplicationInfoWin.GetInfoWin
            pfadedt = InfoWin.GetDataTablePfade()
            Me.GetGruppenParameter(Me._exportGruppe, ApplicationName, ApplicationPath, ConfigPath, pfadedt)

            ' Exportbutton nicht mehr klickbar
            Me.btnExport.Enabled = False

            Try
                Dim AktMessage As String = ""
                Dim importstring As String
                Call SetProgressbar(True)
                ' On success the new row is saved and the field is cleared, so
                ' RemoveDummyExportRow will not delete it when the dialog closes. On failure the
                ' row stays pending and the error text goes into the status message.
                If InfoWin.SynchronisationExport(ApplicationName, ConfigPath, Me._exportSynchRow, AktMessage, AddressOf SetStatusText) Then
                    sdt.SaveChanges()
                    Me._exportSynchRow = Nothing
                    Me.SynchronControl.Refresh()
                    importstring = String.Format("{0}{1}", System.Environment.NewLine, CynoDor.Resources.Resources.DLG_0355)
                Else
                    importstring = String.Format(CynoDor.Resources.Resources.DLG_0356, AktMessage)
                End If

                Call SetStatusText(importstring)
                Dim AktRow As Infragistics.Win.UltraWinGrid.UltraGridRow
                AktRow = Me.SynchronControl.BaseGrid.Grid.ActiveRow
                SwitchButton(AktRow)
                ' CurrentProtokolPath reads the export button state set by the SwitchButton call
                ' just above to decide which protocol file to check.
                If File.Exists(Me.CurrentProtokolPath) Then
                    Me.btnProtokoll.Enabled = True
                End If
            Finally
                Call SetProgressbar(False)
            End Try
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub BtnImportClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnImport.Click
        Try
            Me.StarteImportOderVerwerfen(ImportType.Import)
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub BtnVerwerfenClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnVerwerfen.Click
        Try
            Me.StarteImportOderVerwerfen(ImportType.Verwerfen)
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub SynchronControl1AfterRowSelect(ByVal AktiveRow As Infragistics.Win.UltraWinGrid.UltraGridRow) Handles SynchronControl.AfterRowSelect
        Try
            Me.SwitchButton(AktiveRow)
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub SynchronControl1DeleteRow(ByVal gridRow As Infragistics.Win.UltraWinGrid.UltraGridRow) Handles SynchronControl.DeleteRow
        Try
            Dim SyncDataTable As CynoDor.Data.Tables.User.Syncronisationsverwaltung
            Dim SyncID As Int64

            SyncDataTable = Me.SynchronControl.Syncronisationsverwaltung
            ' The row is removed by the SyncID taken from its grid cell, then the grid is
            ' refreshed so the removed row disappears.
            SyncID = CLng(gridRow.Cells("SyncID").Value)
            SyncDataTable.DeleteSynManagerRowBySyncId(SyncID)

            Me.SynchronControl.Refresh()
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub


    Private Sub SynchronControl1StarteImport() Handles SynchronControl.StarteImport
        Try
            ' The context-menu import and discard commands both require the import button to be
            ' enabled, which mirrors the state SwitchButton chose.
            If btnImport.Enabled Then
                Me.StarteImportOderVerwerfen(ImportType.Import)
            End If
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub SynchronControl1VerwerfeImport() Handles SynchronControl.VerwerfeImport
        Try
            If btnImport.Enabled Then
                Me.StarteImportOderVerwerfen(ImportType.Verwerfen)
            End If
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the path from the active row's Folder cell. It uses the export protocol name while
    ''' export is enabled and the import protocol name otherwise. Without an active row, reading
    ''' ActiveRow throws.
    ''' </summary>
    Private ReadOnly Property CurrentProtokolPath() As String
        Get
            Dim pfadFilename As String
            If Me.btnExport.Enabled Then
                pfadFilename = Path.Combine(Me.SynchronControl.BaseGrid.Grid.ActiveRow.Cells("Folder").Text, Me.SyncBL.ExportProtokollFilename)
            Else
                pfadFilename = Path.Combine(Me.SynchronControl.BaseGrid.Grid.ActiveRow.Cells("Folder").Text, Me.SyncBL.ImportProtokollFileName)
            End If
            Return pfadFilename
        End Get
    End Property

    Private Sub BtnProtokollClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnProtokoll.Click
        Try
            Process.Start(CurrentProtokolPath)
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub SynchronisationManagerDlgFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' CleanUp runs on both FormClosing and FormClosed. The first call deletes the pending
            ' export row and clears the field, so the second call only saves the table again.
            Me.CleanUp()
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub SynchronisationManagerDlgFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            Me.CleanUp()
        Catch ex As Exception
            CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub


    Private Sub SetStatusText(ByVal txt As String)
        Me.lblStatus.Text = txt
        Me.UltraToolTipManager.SetUltraToolTip(Me.lblStatus, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(txt, Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default]))
        ' The method is also passed as a callback into the synchronous import and export. DoEvents
        ' lets the label repaint while that work blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This method has no exception handler of its own; errors reach the catch blocks of the
    ''' calling event handlers. It saves pending table changes before the import starts, and it
    ''' relies on an active grid row for the SyncID and group.
    ''' </summary>
    Private Sub StarteImportOderVerwerfen(importArt As ImportType)
        Dim ApplicationPath As String = Nothing
        Dim ConfigPath As String = Nothing
        Dim ApplicationName As String = Nothing
        Dim importStatus As String = ""
        Dim sdt As New CynoDor.Data.Tables.User.Syncronisationsverwaltung.SyncVerwaltungDataStruct
        Dim FehlerMeldung As String = ""
        Dim AktiveRow As Infragistics.Win.UltraWinGrid.UltraGridRow
        Dim gruppe As String
        Dim SyncID As Int64
        Dim SyncControl As CynoDor.Data.Tables.User.Syncronisationsverwaltung.SynchronDataAndObj

        AktiveRow = Me.SynchronControl.BaseGrid.Grid.ActiveRow
        SyncID = CLng(AktiveRow.Cells("SyncID").Value)
        SyncControl.SynchronizeDt = Me.SynchronControl.Syncronisationsverwaltung
        SyncControl.SynchronizeDataStruct = sdt
        SyncControl.SynchronizeDt.SaveChanges()

        SyncControl.SynchronizeDataStruct.Auftragsid = SyncID
        gruppe = AktiveRow.Cells("Group").Text

        Dim pfadedt As DataTable
        Dim InfoWin As CynoDor.ApplicationInfoWin
        InfoWin = CynoDor.ApplicationInfoWin.GetInfoWin
        pfadedt = InfoWin.GetDataTablePfade
        GetGruppenParameter(gruppe, ApplicationName, ApplicationPath, ConfigPath, pfadedt)

        ' Exportbutton nicht mehr klickbar
        Me.btnExport.Enabled = False

        Try
            Call SetProgressbar(True)

            If importArt = ImportType.Import Then
                Me.btnImport.Enabled = False
                Me.btnVerwerfen.Enabled = False
                If InfoWin.SynchronisationImport(ApplicationName, ConfigPath, SyncControl, FehlerMeldung, AddressOf SetStatusText) Then
                    importStatus = String.Format("{0}{1}", System.Environment.NewLine, CynoDor.Resources.Resources.DLG_0353)
                Else
                    importStatus = String.Format(CynoDor.Resources.Resources.DLG_0354, FehlerMeldung)
                End If
            ElseIf importArt = ImportType.Verwerfen Then
                ' Answering No leaves the method from inside the Try. The Finally block still
                ' runs, but the refresh, CleanUp and button reset after the Try are skipped.
                Dim dr As DialogResult = MessageBox.ShowYesNo("Wollen Sie den Export wirklich verwerfen")
                If dr = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                Else
                    If InfoWin.SynchronisationVerwerfen(ApplicationName, ConfigPath, SyncControl, FehlerMeldung) Then
                        importStatus = System.Environment.NewLine & CynoDor.Resources.Resources.WRN_0115
                    Else
                        importStatus = CynoDor.Resources.Resources.WRN_0063
                    End If
                End If
            End If
            SetStatusText(importStatus)
            SwitchButton(AktiveRow)
        Finally
            Call SetProgressbar(False)
        End Try
        Me.SynchronControl.Refresh()
        ' Removes the export row that was still pending, so from here on SwitchButton cannot turn
        ' export on again in this dialog.
        CleanUp()
        _exportSynchRow = Nothing
        SwitchButton(AktiveRow)
    End Sub

    ''' <summary>
    ''' Resets every action to off, then turns on export only for the pending export row. For any
    ''' other row it works out import, discard, delete and the protocol button from that row's cells
    ''' and the current user.
    ''' </summary>
    Private Sub SwitchButton(AktiveRow As Infragistics.Win.UltraWinGrid.UltraGridRow)
        SwitchButtonImportVerwerfen(False)
        Me.btnExport.Enabled = False
        Me.SynchronControl.ContextMenuImportVisible = False
        Me.SynchronControl.ContextMenuDeleteVisible = False
        Me.btnProtokoll.Enabled = False

        If ObjectExtensions.IsNotNull(Me._exportSynchRow) Then
            Select Case Me._exportSynchRow.SyncId
                ' Compares the pending row's SyncID with the SyncID cell of the active row; they
                ' match only when the new export row is selected.
                Case CLng(AktiveRow.Cells("SyncID").Value)
                    Me.btnExport.Enabled = True
            End Select
        End If
        If Not Me.btnExport.Enabled Then
            Dim importStatus As String
            Dim pfadFilename As String
            Dim exportDatum As Date
            pfadFilename = Path.Combine(AktiveRow.Cells("Folder").Text, Me.SyncBL.ImportProtokollFileName)

            If (File.Exists(pfadFilename)) Then
                Me.btnProtokoll.Enabled = True
            End If

            ' exportDatum is still Date's default value here, so importStatus holds that default
            ' date as a short date string.
            importStatus = exportDatum.ToShortDateString()

            Dim importdatum As String = importStatus
            Dim gruppe As String = AktiveRow.Cells("Group").Text
            ' When ImportDate has a value, importdatum takes that date. Otherwise it keeps the
            ' default-date string from above.
            If Not IsDBNull(AktiveRow.Cells("ImportDate").Value) Then
                exportDatum = CDate(AktiveRow.Cells("ImportDate").Value)
                importdatum = exportDatum.ToShortDateString()
            End If

            Dim importEnable As Boolean = False
            ' True when the row has no ImportDate (the two strings are equal) and has an
            ' ExportDate. Example: ExportDate set and ImportDate DBNull makes it True; any real
            ' ImportDate makes the strings differ and makes it False.
            Dim verwerfenIsEnabled As Boolean = (importStatus = importdatum) And Not IsDBNull(AktiveRow.Cells("ExportDate").Value)
            Dim SyncID As Long
            If Me._mgruppenSyncIdStarttable.ContainsKey(gruppe) Then
                SyncID = Me._mgruppenSyncIdStarttable(gruppe)
                ' Import is offered only if the row's group is in the dictionary with SyncID 0 and
                ' the row has been exported but not yet imported.
                If SyncID = 0 AndAlso verwerfenIsEnabled Then
                    importEnable = True
                End If
            End If
            Call SwitchButtonImportVerwerfen(importEnable)

            Dim rowUserName As String = AktiveRow.Cells("UserName").Text
            Dim currentUser As CynoDor.Project.ManagementData.User = CynoDor.Project.Management.[Shared].ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetUser(CynoDor.Project.Management.[Shared].ApplicationInfo.GetInfo.User.UserID)
            Dim verwerfenEnable As Boolean = True
            If ObjectExtensions.IsNotNull(currentUser) Then
                Dim isAdministrator As Boolean = currentUser.Admin
                ' A user who is neither the row's owner nor an administrator cannot discard the
                ' export. The discard button's visibility still follows importEnable through
                ' SwitchButtonImportVerwerfen.
                If Not rowUserName.IsEqual(currentUser.Name, True) AndAlso Not isAdministrator Then
                    Me.btnVerwerfen.Enabled = Not verwerfenEnable
                    Me.SynchronControl.ContextMenuVerwerfenEnable = Not verwerfenEnable
                Else
                    Me.btnVerwerfen.Enabled = verwerfenEnable
                    Me.SynchronControl.ContextMenuVerwerfenEnable = verwerfenEnable
                End If
            End If
            Me.SynchronControl.ContextMenuImportVisible = importEnable
            ' Delete is offered only for rows that are not waiting for import, that is rows with
            ' an import date or without an export date.
            Me.SynchronControl.ContextMenuDeleteVisible = Not verwerfenIsEnabled
        End If
    End Sub

    ''' <summary>
    ''' Callers pass True before a long-running operation and False in their Finally blocks.
    ''' </summary>
    Private Sub SetProgressbar(pVisible As Boolean)
        pVisible = False
        Me.ProgressBar.Visible = pVisible
        Me.lblStatus.Visible = Not pVisible
    End Sub

    ''' <summary>
    ''' Import and export never show together: enabling import also shows discard and hides the
    ''' export button.
    ''' </summary>
    Private Sub SwitchButtonImportVerwerfen(enable As Boolean)
        Me.btnImport.Enabled = enable
        Me.btnVerwerfen.Visible = enable
        Me.btnExport.Visible = Not enable
    End Sub

    ''' <summary>
    ''' Example: a path entry of "C:\Apps\" plus Programm "Tool.exe" gives application "Tool" and
    ''' appPath "C:\Apps\". The CFG_Datei value is combined with the application path, and
    ''' Path.Combine returns it unchanged if it is already absolute. kurzPfad is reused to hold the
    ''' file extension.
    ''' </summary>
    Sub GetGruppenParameter(ByVal gruppe As String,
                         ByRef application As String, ByRef appPath As String, ByRef configPath As String, pfadedt As DataTable)

        Dim Tabpath As DataRow
        Dim PfadNr As Integer
        Dim programm As String
        Dim cfg As String

        Tabpath = GetGruppenDatarow(gruppe)
        PfadNr = CInt(Tabpath.Item("Pfad_id"))
        Dim pfadTable As New CynoDor.Data.Tables.User.Pfade(pfadedt)
        Dim kurzPfad As String = Nothing
        Dim langPfad As String = Nothing
        pfadTable.GetPfadByID(PfadNr, kurzPfad, langPfad)
        programm = CStr(Tabpath.Item("Programm"))
        langPfad = langPfad & programm

        cfg = CStr(Tabpath.Item("CFG_Datei"))
        cfg = Path.Combine(CynoDor.ApplicationInfoDev.GetInfo.AppPath, cfg)

        Dim dfinfo As New FileInfo(langPfad)
        langPfad = dfinfo.DirectoryName & "\"
        Dim datei As String = dfinfo.Name
        kurzPfad = dfinfo.Extension

        ' Removes the extension from the file name. Example: "Tool.exe" minus ".exe" gives "Tool".
        ' If there is no extension, the name stays as it is.
        datei = datei.Substring(0, datei.Length - kurzPfad.Length)
        configPath = cfg
        application = datei
        appPath = langPfad
    End Sub

    Private Function GetGruppenDatarow(ByVal gruppe As String) As DataRow
        Dim view As DataView
        Dim row As DataRow
        Dim filterstr As String

        view = New DataView(Me._syncGruppenDt)
        ' The group name goes through Tools.HQ before it is placed in the filter expression.
        filterstr = "Gruppenname = " & Tools.HQ(gruppe)
        view.RowFilter = filterstr
        ' Returns the first matching group row. If no group matches, view(0) throws, and the
        ' exception reaches the calling event handler's catch block.
        row = view(0).Row
        Return row
    End Function

    Private Sub RemoveDummyExportRow()
        Dim SyncDataTable As CynoDor.Data.Tables.User.Syncronisationsverwaltung

        SyncDataTable = Me.SynchronControl.Syncronisationsverwaltung

        ' Löschen der Export-Dummyzeile
        SyncDataTable.SaveChanges()
        If ObjectExtensions.IsNotNull(Me._exportSynchRow) Then
            ' Delete followed by SaveChanges removes the unsaved export row for good. Clearing the
            ' field keeps a later CleanUp call from deleting it a second time.
            Call Me._exportSynchRow.Delete()
            SyncDataTable.SaveChanges()
            Me._exportSynchRow = Nothing
        End If
    End Sub

    Private Sub CleanUp()
        RemoveDummyExportRow()
    End Sub

End Class
End Namespace
