' Backs the special buttons of the pipe-network record forms and dispatches each click by its
' upper-cased macro name. The line buttons check whether a pipe's start or end point number
' matches a shaft (SC) or a connection point (AP) and compute the pipe length from both points'
' coordinates and sole heights. The DVD button uses CreateControlSelection to filter the DVD table
' down to the current record, and that call also fills the _anlage, _anlageKey, _richtung and
' _zaehler fields. DvdStarter then lets the user pick a video, ShowVideo checks the player and the
' film file, and PrepareVideo reads those fields, writes a temporary Access database and starts
' the player, so CreateControlSelection must run before PrepareVideo. Temporary tables such as
' "tmpSchacht" are closed before each reuse of their name.
Option Explicit On
Option Strict On
Imports CynoDor.Developer.Win
Imports CynoDor.Resources
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data.Access
Imports CynoDor.Contracts.Developer
Imports CynoDor.Win.Dialogs

Namespace Global.CynoDor.Developer.PlugIn.Kanal
Class KanalPlugIn
    Inherits Contracts.BasePlugIn

    ''' <summary>
    ''' Name of the GIS table that lists the recorded videos; it also serves as the grid header for
    ''' the data-carrier column and as a folder name when a film file is searched.
    ''' </summary>
    Private Const DvdTabName As String = "DVD"

    ''' <summary>
    ''' Value written into the DVD.Anlagentyp filter by CreateControlSelection: 1 for pipe sections,
    ''' videos and branches, 3 for shafts.
    ''' </summary>
    Private _anlagenTyp As Integer = 1
    ''' <summary>
    ''' Table name of the current form dialog, set by CreateControlSelection; PrepareVideo branches
    ''' on it and stores it as MI_Tabelle.
    ''' </summary>
    Private _anlage As String = Nothing
    ''' <summary>
    ''' Key of the current record, taken from row 0 of the current selection; it is used quoted in
    ''' the DVD filter and in the inspection-data queries.
    ''' </summary>
    Private _anlageKey As String = Nothing
    ''' <summary>
    ''' Direction value of the current video or branch record; it only decides which Urichtung
    ''' letters the DVD filter accepts.
    ''' </summary>
    Private _richtung As String = Nothing
    ''' <summary>
    ''' Start counter for the player, read from Video_Zählerstand for videos and branches, or
    ''' computed in PrepareVideo for pipe sections; it is padded to five digits before it is written
    ''' as TC_Start.
    ''' </summary>
    Private _zaehler As String = Nothing

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Macro names are compared upper-cased, so "Kanal.DVDStarter" and "KANAL.DVDSTARTER" both
    ''' start the video; any other macro name does nothing.
    ''' </summary>
    Protected Overrides Sub SpecialButtonExecute(ctlInfo As IGcfControlInfo)
        Select Case ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.MacroDefName).ToUpper

            Case "KANAL.DVDSTARTER"
                DvdStarter(ctlInfo)
            Case "KANAL.BISPUNKT_SCAP"
                BisPunkt_SCAP()
            Case "KANAL.VONPUNKT_SCAP"
                VonPunkt_SCAP()
            Case "KANAL.RECHNELEITUNGSLÄNGE"
                RechneLeitungslänge()

        End Select

    End Sub

    ''' <summary>
    ''' Only the exact spelling "Kanal.DVDStarter" gets a computed caption such as "DVD 7" or "DVD
    ''' keine"; every other button gets Nothing.
    ''' </summary>
    Protected Overrides Sub SpecialButtonGetCaption(ctlInfo As IGcfControlInfo, ByRef caption As String)

        If ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.MacroDefName) = "Kanal.DVDStarter" Then
            Dim tmpEnabled As Boolean
            GetButtonInternals(ctlInfo, tmpEnabled, caption)
        Else
            caption = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The DVD button takes its state from GetButtonInternals. The three line macros are enabled
    ''' only while the "Leitung" table is writable, because they write values back into the form.
    ''' Any other macro is disabled.
    ''' </summary>
    Protected Overrides Sub SpecialButtonGetEnabled(ctlInfo As IGcfControlInfo, ByRef enabled As Boolean)
        Dim macroName As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.MacroDefName).ToUpper
        If ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.MacroDefName) = "Kanal.DVDStarter" Then
            Dim sCaption As String
            sCaption = ""
            GetButtonInternals(ctlInfo, enabled, sCaption)
        ElseIf macroName = "KANAL.BISPUNKT_SCAP" OrElse macroName = "KANAL.VONPUNKT_SCAP" OrElse macroName = "KANAL.RECHNELEITUNGSLÄNGE" Then
            If DataGis.Table("Leitung").ReadOnly = True Then
                enabled = False
            Else
                enabled = True
            End If
        Else
            enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Both wrappers pass the column holding the point number, the column holding the point type
    ''' (SC/AP) and a display label used in the messages.
    ''' </summary>
    Private Sub VonPunkt_SCAP()
        GetSchachtoderAnschlusspunkt("Von_Punkt_NR", "Von_Punkt_aus", "Von-Punkt")
    End Sub

    Private Sub BisPunkt_SCAP()
        GetSchachtoderAnschlusspunkt("Bis_Punkt_NR", "Bis_Punkt_Aus", "Bis-Punkt")
    End Sub


    ''' <summary>
    ''' Reads both end points from the form, looks up their plan coordinates, and writes the 3D
    ''' distance into the form's length field; it stops with a warning at the first point that
    ''' cannot be resolved.
    ''' </summary>
    Private Sub RechneLeitungslänge()
        Dim bLeitungspunktOK As Boolean
        Dim strMeldung As String = ""
        Dim xRW As Double
        Dim xHW As Double
        Dim yRW As Double
        Dim yHW As Double
        Dim dLänge As Decimal

        Dim punktNr As String
        Dim punktAus As String
        Dim rückgabe As String

        'Leitunspunktkoordinaten bestimmen
        punktAus = KarteiBl.GetControlValueByDbSpalte("Von_Punkt_aus").Trim()
        punktNr = KarteiBl.GetControlValueByDbSpalte("Von_Punkt_NR").Trim()

        rückgabe = ""
        ' rückgabe carries the specific reason (unknown type, no match, several matches) and is
        ' appended below the general warning.
        bLeitungspunktOK = GetLeitungspunktKoo(punktNr, punktAus, xRW, xHW, rückgabe)
        If bLeitungspunktOK = False Then
            MessageBox.ShowWarning(WRN_0022 & vbNewLine & rückgabe)
            Exit Sub
        End If

        punktAus = KarteiBl.GetControlValueByDbSpalte("Bis_Punkt_aus").Trim()
        punktNr = KarteiBl.GetControlValueByDbSpalte("Bis_Punkt_NR").Trim()

        rückgabe = ""
        bLeitungspunktOK = GetLeitungspunktKoo(punktNr, punktAus, yRW, yHW, rückgabe)
        If bLeitungspunktOK = False Then
            MessageBox.ShowWarning(WRN_0022 & vbNewLine & rückgabe)
            Exit Sub
        End If

        'Sohlhöhen
        Dim sohleX As Double
        Dim sohleY As Double
        ' Double.TryParse leaves 0 for an empty or non-numeric field. It also reads the value with the
        ' current culture's decimal separator.
        Double.TryParse(KarteiBl.GetControlValueByDbSpalte("Sohlhöhe_von_Punkt_Nr").Trim(), sohleX)
        Double.TryParse(KarteiBl.GetControlValueByDbSpalte("Sohlhöhe_Bis_Punkt_Nr").Trim(), sohleY)
        ' Because TryParse yields 0 for empty input, a sole height of exactly 0 is treated the
        ' same as a missing one, and no length is computed.
        If sohleX = 0 OrElse sohleY = 0 Then
            Dim formatString As String = WRN_0023
            formatString = String.Format(formatString, vbNewLine)
            MessageBox.ShowWarning(formatString)
            Exit Sub
        End If


        'Berechnung
        dLänge = CDec(Math.Pow(Math.Pow((xRW - yRW), 2) + Math.Pow((xHW - yHW), 2) + Math.Pow((sohleX - sohleY), 2), 0.5))
        ' The value is the straight-line distance including the height difference. For example,
        ' points (1000, 2000) and (1003, 2004) with soles 10 and 12 give sqrt(9 + 16 + 4) =
        ' 5.385…, stored as 5.39. Decimal.Round rounds midpoints to even by default, so 2.125
        ' becomes 2.12.
        dLänge = Decimal.Round(dLänge, 2)

        'neue Länge zuweisen
        KarteiBl.SetControlValueByDBSpalte("Länge_der_Anschlussleitung", dLänge.ToString, strMeldung)
        If Not IsNothing(strMeldung) Then
            MessageBox.ShowWarning(strMeldung)
        End If

    End Sub

    ''' <summary>
    ''' Returns True and fills rw/hw only when the point type is AP or SC (case-insensitive) and
    ''' exactly one matching record exists; otherwise it returns False with the reason in rückgabe
    ''' and leaves rw/hw unchanged.
    ''' </summary>
    Private Function GetLeitungspunktKoo(punktNr As String, punktAus As String, ByRef rw As Double, ByRef hw As Double, ByRef rückgabe As String) As Boolean
        Dim bRet As Boolean
        Dim iCount As Integer

        bRet = False

        rückgabe = ""
        ' Any type other than AP or SC, including an empty one, is rejected before a table is
        ' touched.
        If Not StringExtensions.IsEqual(punktAus, "AP", True) AndAlso Not StringExtensions.IsEqual(punktAus, "SC", True) Then
            rückgabe = String.Format(CynoDor.Resources.Resources.WRN_0024, punktNr)
            Return bRet
        End If

        If StringExtensions.IsEqual(punktAus, "AP", True) Then
            ' Anschlusspunktkoordinaten lesen
            DataGis.Table("tmpSchacht").Close()
            ' The temporary table holds the connection points whose designation equals punktNr;
            ' its row count decides between "ambiguous", "not found" and success.
            DataGis.CreateTempTable("Anschlusspunkt", "tmpSchacht", "Anschlusspunktbezeichnung", punktNr, True)
            iCount = DataGis.Table("tmpSchacht").Rows.Count
            If iCount > 1 Then
                rückgabe = String.Format(WRN_0025, punktNr, "Anschlusspunkt")
                DataGis.Table("tmpSchacht").Close()
                GoTo End_Sub
            End If
            If iCount = 0 Then
                rückgabe = String.Format(WRN_0026, punktNr, "Anschlusspunkt")
                DataGis.Table("tmpSchacht").Close()
                GoTo End_Sub
            End If

            ' Connection points store their coordinates in Rechtswert_Punkt_m/Hochwert_Punkt_m,
            ' while shafts use Rechts/Hoch; the values are converted to Decimal and then widened
            ' to Double by the ByRef parameters.
            rw = CType(DataGis.Table("tmpSchacht").GetDataTable().Rows(0).Item("Rechtswert_Punkt_m"), Decimal)
            hw = CType(DataGis.Table("tmpSchacht").GetDataTable().Rows(0).Item("Hochwert_Punkt_m"), Decimal)

            DataGis.Table("tmpSchacht").Close()

        Else
            ' Schachtkoordinaten lesen
            DataGis.Table("tmpSchacht").Close()
            DataGis.CreateTempTable("Schacht", "tmpSchacht", "Schachtnummer", punktNr, True)
            iCount = DataGis.Table("tmpSchacht").Rows.Count
            If iCount > 1 Then
                rückgabe = String.Format(WRN_0025, punktNr, "Schacht")
                DataGis.Table("tmpSchacht").Close()
                GoTo End_Sub
            End If
            If iCount = 0 Then
                rückgabe = String.Format(WRN_0026, punktNr, "Schacht")
                DataGis.Table("tmpSchacht").Close()
                GoTo End_Sub
            End If

            rw = CType(DataGis.Table("tmpSchacht").GetDataTable().Rows(0).Item("Rechts"), Decimal)
            hw = CType(DataGis.Table("tmpSchacht").GetDataTable().Rows(0).Item("Hoch"), Decimal)

            DataGis.Table("tmpSchacht").Close()
        End If

        ' Reached only after coordinates were read; every failure path jumps past this line to
        ' End_Sub, so it returns False.
        bRet = True

End_Sub:
        Return bRet

    End Function

    ''' <summary>
    ''' Decides whether the point number in dbSpalteNr refers to a shaft or a connection point, asks
    ''' the user when that is unclear, and writes "SC" or "AP" into dbSpalteArt.
    ''' </summary>
    Private Sub GetSchachtoderAnschlusspunkt(dbSpalteNr As String, dbSpalteArt As String, pktBez As String)
        Dim strMeldung As String
        Dim leitkanalPunktnr As String = KarteiBl.GetControlValueByDbSpalte(dbSpalteNr)

        ' Without a point number nothing can be looked up, so the user gets a warning and nothing
        ' is changed.
        If IsNothing(leitkanalPunktnr) OrElse leitkanalPunktnr = "" Then
            MessageBox.ShowWarning(WRN_0027)
            Exit Sub
        End If

        ' da es einen Schacht, einen Anschlusspunkt oder beides geben kann
        ' ist die Frage zu beantworten, was übernommen wird!
        Dim leitkanalPunktart As String = KarteiBl.GetControlValueByDbSpalte(dbSpalteArt)
        Dim istSchacht As Boolean = False
        Dim istAP As Boolean = False
        Dim anzahlSatz As Integer

        ' vorhandene Leitungsdaten anzeigen:
        DataGis.Table("tmpSchacht").Close()
        ' Only the row count is needed here, so the temporary table is closed right after
        ' counting.
        DataGis.CreateTempTable("Schacht", "tmpSchacht", "Schachtnummer", leitkanalPunktnr, True)
        anzahlSatz = DataGis.Table("tmpSchacht").Rows.Count
        DataGis.Table("tmpSchacht").Close()

        ' More than one shaft with the same number is ambiguous and ends the method before the
        ' connection points are checked.
        If anzahlSatz > 1 Then
            strMeldung = WRN_0025
            strMeldung = String.Format(strMeldung, leitkanalPunktnr, "Schacht")
            MessageBox.ShowWarning(strMeldung)
            Exit Sub
        ElseIf anzahlSatz = 1 Then
            istSchacht = True
        End If

        DataGis.Table("tmpAP").Close()
        ' Same count for connection points, under a separate temporary name.
        DataGis.CreateTempTable("Anschlusspunkt", "tmpAP", "Anschlusspunktbezeichnung", leitkanalPunktnr, True)
        anzahlSatz = DataGis.Table("tmpAP").Rows.Count
        DataGis.Table("tmpAP").Close()

        If anzahlSatz > 1 Then
            strMeldung = WRN_0025
            strMeldung = String.Format(strMeldung, leitkanalPunktnr, "Anschlusspunkt")
            MessageBox.ShowWarning(strMeldung)
            Exit Sub
        ElseIf anzahlSatz = 1 Then
            istAP = True
        End If

        Dim zuSetzen As String = ""

        ' When both kinds exist, the dialog preselects the type already stored in the form;
        ' anything but "SC" preselects the connection point.
        If istSchacht = True AndAlso istAP = True Then
            ' Schacht und Anschluspunkt vorhanden
            Dim dlg As New SchachtOderApDLG
            If StringExtensions.IsEqual(leitkanalPunktart, "SC", True) Then
                dlg.RadioSchacht.Checked = True
            Else
                dlg.RadioAnschlusspunkt.Checked = True
            End If
            strMeldung = DLG_0246
            strMeldung = String.Format(strMeldung, leitkanalPunktnr, vbNewLine, "Anschlusspunkt", "Schacht")
            dlg.Label1.Text = strMeldung
            dlg.ShowDialog()
            ' Shows a warning when neither or both radio buttons end up checked; the code below
            ' still sets a value.
            If Not (dlg.RadioSchacht.Checked = True OrElse dlg.RadioAnschlusspunkt.Checked = True) OrElse (dlg.RadioSchacht.Checked = True AndAlso dlg.RadioAnschlusspunkt.Checked = True) Then
                strMeldung = WRN_0028
                MessageBox.ShowWarning(strMeldung)
            End If

            ' The result is "SC" only if the shaft radio is checked; every other state gives "AP".
            If dlg.RadioSchacht.Checked = True Then
                zuSetzen = "SC"
            Else
                zuSetzen = "AP"
            End If
        ElseIf istSchacht = False AndAlso istAP = True Then
            If StringExtensions.IsEqual(leitkanalPunktart, "AP", True) Then
                strMeldung = DLG_0247
                strMeldung = String.Format(strMeldung, pktBez)
                MessageBox.ShowInfo(strMeldung)
            Else
                ' nachfragen ob setzen
                strMeldung = DLG_0248
                strMeldung = String.Format(strMeldung, leitkanalPunktnr, vbNewLine, pktBez, "Anschlusspunkt", "Anschlusspunkt")
                If MessageBox.ShowYesNo(strMeldung) = Windows.Forms.DialogResult.Yes Then
                    zuSetzen = "AP"
                End If
            End If
        ElseIf istSchacht = True AndAlso istAP = False Then
            If StringExtensions.IsEqual(leitkanalPunktart, "SC", True) Then
                strMeldung = DLG_0249
                strMeldung = String.Format(strMeldung, pktBez)
                MessageBox.ShowInfo(strMeldung)
            Else
                ' nachfragen ob setzen
                strMeldung = DLG_0248
                strMeldung = String.Format(strMeldung, leitkanalPunktnr, vbNewLine, pktBez, "Schacht", "Schacht")
                If MessageBox.ShowYesNo(strMeldung) = Windows.Forms.DialogResult.Yes Then
                    zuSetzen = "SC"
                End If
            End If
        ElseIf istSchacht = False AndAlso istAP = False Then
            strMeldung = WRN_0029
            strMeldung = String.Format(strMeldung, vbNewLine, leitkanalPunktnr)
            MessageBox.ShowWarning(strMeldung)
        End If

        ' An empty zuSetzen means the user declined or nothing matched, so the form is written
        ' only when a type was chosen; the setter's message, if any, is shown.
        If zuSetzen <> "" Then
            Dim strMeldungKanaldaten As String = ""
            KarteiBl.SetControlValueByDBSpalte(dbSpalteArt, zuSetzen, strMeldungKanaldaten)
            If Not strMeldungKanaldaten Is Nothing AndAlso strMeldungKanaldaten <> "" Then
                MessageBox.ShowWarning(strMeldungKanaldaten)
            End If
        End If

    End Sub

#Region "DVD"

    ''' <summary>
    ''' Builds the DVD selection for the current record. With two or more videos it lets the user
    ''' pick one in a grid; with exactly one it plays that one; with none it shows an info message.
    ''' </summary>
    Private Sub DvdStarter(ctlInfo As IGcfControlInfo)

        ' user identifies video...
        Dim dVDStarterDLG1 As DVDStarterDLG = Nothing
        Try
            ' CreateControlSelection can throw for an unsupported form table; the Finally block
            ' still disposes the dialog if it was created.
            CreateControlSelection(ctlInfo)
            Dim sSelectionNameCtl As String = KarteiBl.GetSelectionNameControl(ctlInfo)
            If DataGis.Table(sSelectionNameCtl).Rows.Count > 0 Then
                dVDStarterDLG1 = New DVDStarterDLG
                Dim orderedCols As New List(Of String)
                orderedCols.Add("Datum")
                orderedCols.Add("Datenträger")
                orderedCols.Add("Dateiname")
                orderedCols.Add("URichtung")
                Dim dtGrid As DataTable = DataGis.Table(sSelectionNameCtl).GetDataTable(orderedCols)
                ' The grid shows Datum, Datenträger, Dateiname and URichtung under readable
                ' headers and hides all other columns.
                If dtGrid.Rows.Count > 1 Then
                    dVDStarterDLG1.grd1.DataSource = dtGrid
                    If dVDStarterDLG1.grd1.DisplayLayout.Bands.Count > 0 Then
                        Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn
                        For Each col In dVDStarterDLG1.grd1.DisplayLayout.Bands(0).Columns
                            Select Case col.Key.ToLower
                                Case "datum"
                                    col.Header.Caption = "Datum"
                                    col.Width = 90
                                    col.Hidden = False
                                Case "datenträger"
                                    col.Header.Caption = DvdTabName
                                    col.Width = 50
                                    col.Hidden = False
                                Case "dateiname"
                                    col.Header.Caption = "Dateiname"
                                    col.Width = 120
                                    col.Hidden = False
                                Case "urichtung"
                                    col.Header.Caption = "Untersuchungsrichtung"
                                    col.Hidden = False
                                Case Else
                                    col.Hidden = True
                            End Select
                        Next
                    End If

                    ' The dialog's SelectedIndex is a row index into the same control selection
                    ' that ShowVideo reads from; a negative index makes ShowVideo do nothing.
                    If dVDStarterDLG1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ShowVideo(dVDStarterDLG1.SelectedIndex, ctlInfo)
                    End If
                Else
                    ' A single row needs no choice, so row 0 is played directly.
                    ShowVideo(0, ctlInfo)
                End If
            Else
                MessageBox.ShowInfo(DLG_0250)
            End If
        Finally
            If Not dVDStarterDLG1 Is Nothing Then
                dVDStarterDLG1.Dispose()
                dVDStarterDLG1 = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sets the DVD button's caption and enabled state: "DVD " plus the first video's data carrier,
    ''' or "DVD keine" and disabled when there is none. It stays empty and disabled while the DVD
    ''' table is closed.
    ''' </summary>
    Private Sub GetButtonInternals(ctlInfo As IGcfControlInfo, ByRef bEnabled As Boolean, ByRef sCaption As String)

        sCaption = ""
        bEnabled = False

        ' The caption lookup rebuilds the control selection through GetDvdDatentraeger, so each
        ' caption or enabled query refreshes the DVD filter and the plug-in fields.
        If DataGis.Table(DvdTabName).Open Then

            sCaption = GetDvdDatentraeger(ctlInfo)

            If sCaption Is Nothing OrElse sCaption = "" Then
                sCaption = "keine"
                bEnabled = False
            Else
                bEnabled = True
            End If

            ' Replace fills the single placeholder, so "7" becomes "DVD 7".
            Dim fstr As String = "DVD {0}"
            sCaption = fstr.Replace("{0}", sCaption)

        End If

    End Sub

    ''' <summary>
    ''' Looks for CynoDor_Player.exe in the application folder; the full path is returned even when
    ''' the file is missing, so the message can show it.
    ''' </summary>
    Private Function CheckCynoDorPlayer(ByRef playerFile As String) As Boolean
        playerFile = IO.Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "CynoDor_Player.exe")
        If IO.File.Exists(playerFile) Then
            Return True
        Else
            Dim msg As String = ERR_0073
            msg = String.Format(msg, playerFile)
            MessageBox.ShowInfo(msg)
            Return False
        End If
    End Function

    'soll es auch nachfragen falls nicht am angegebenen Ort
    'sinnvoll, da letzteres nicht so offensichtlich
    Private Function CheckMpegFile(ByRef mpegFile As String, dtNr As String) As Boolean
        ' Tries, in order, the stored full path, the "DVD" subfolder next to the DVD table's file,
        ' and the DVD_Pfad folder from Kanal.ini; only then does it ask the user. mpegFile
        ' receives the path that was found.
        If IO.File.Exists(mpegFile) Then
            Return True
        Else
            'Falls die angegebene Vollpfadangabe nicht mehr stimmt, Pfad nach Projektpfad versuchen
            Dim tmparr() As String = mpegFile.Split("\"c)
            ' The bare file name is the text after the last backslash, so "D:\Videos\h1.mpg" gives
            ' "h1.mpg".
            Dim sFileName As String = tmparr(tmparr.Length - 1)

            Dim fi As New IO.FileInfo(DataGis.Table(DvdTabName).FilePath)
            mpegFile = fi.DirectoryName & "\DVD\" & sFileName
            If IO.File.Exists(mpegFile) Then
                Return True
            Else
                'Falls der Pfad nach Projektpfad nicht funktioniert Pfad aus Kanal.ini versuchen
                Dim kanalIni As New [Shared].Tools.IniFile(GetKanalIniPath)
                ' The INI value is prefixed directly, so it has to end with a separator; the value
                ' written below keeps its trailing backslash.
                mpegFile = kanalIni.GetString("Allgemein", "DVD_Pfad", "") & sFileName
                If IO.File.Exists(mpegFile) Then
                    Return True
                Else
                    'Ansonsten nachfragen, ob der gefragte Pfad verwendet  oder ob ein anderer Pfad angegeben werden soll
                    'oder ob Pfad aufgegeben werden soll
                    If dtNr Is Nothing Then dtNr = ""
                    Dim dialogText As String = DLG_0251
                    dialogText = String.Format(dialogText, Environment.NewLine, mpegFile, dtNr, sFileName)
                    MessageBox.ShowInfo(dialogText)
                    Dim sPath As String
                    ' Reopens the file dialog until the user cancels or picks a path ending with
                    ' the expected file name, compared with EndsWithIC.
                    Do
                        sPath = Win.Dialogs.InOut.OpenFileDLG(ApplicationInfoDev.GetInfo.AppPath,
                                                              "*.*|*.*", "Wo ist " & sFileName, sFileName)
                        If Not sPath Is Nothing AndAlso sPath <> "" Then
                            If Not sPath.EndsWithIC(sFileName) Then
                                dialogText = DLG_0252
                                MessageBox.ShowInfo(dialogText)
                            End If
                        End If
                    Loop Until (sPath Is Nothing OrElse sPath = "") OrElse sPath.EndsWithIC(sFileName)

                    If sPath Is Nothing OrElse sPath = "" OrElse Not IO.File.Exists(sPath) Then
                        'User hat auf "Abbrechen" gedrückt
                        Return False
                    Else
                        'DVD-Pfad persistieren
                        kanalIni.WriteString("Allgemein", "DVD_Pfad", sPath.Replace(sFileName, ""))
                        ' The folder is persisted as the chosen path with the file name removed,
                        ' so "E:\Film\h1.mpg" stores "E:\Film\" for the next lookup.
                        mpegFile = sPath
                        Return True
                    End If
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Kanal.ini lives in the application folder; it is read and written only by CheckMpegFile.
    ''' </summary>
    Private Function GetKanalIniPath() As String
        Dim strPath As String
        strPath = IO.Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "Kanal.ini")
        Return strPath
    End Function

    ''' <summary>
    ''' Checks the player first and then the film file, stopping silently or after that check's own
    ''' message when either is missing. Only then does it build the database and start playback.
    ''' </summary>
    Private Sub ShowVideo(selectedIndex As Integer, ctlInfo As IGcfControlInfo)
        If selectedIndex < 0 Then
            Exit Sub
        End If

        Dim playerFile As String = ""
        If Not CheckCynoDorPlayer(playerFile) Then
            Exit Sub
        End If

        Dim tabDvdSelectionName As String = KarteiBl.GetSelectionNameControl(ctlInfo)
        Dim mpegFile As String
        ' The file name and the data carrier come from the chosen row of the control selection;
        ' the carrier appears only in the "where is the file" prompt.
        mpegFile = DataGis.Table(tabDvdSelectionName).GetRawValue("Dateiname", selectedIndex).ToString

        Dim sDtNr As String
        sDtNr = DataGis.Table(tabDvdSelectionName).GetRawValue("Datenträger", selectedIndex).ToString
        If Not CheckMpegFile(mpegFile, sDtNr) Then
            Exit Sub
        End If

        PrepareVideo(selectedIndex, tabDvdSelectionName, mpegFile, playerFile)

    End Sub

    ''' <summary>
    ''' Writes the chosen video's metadata and, for anything other than a shaft, the matching
    ''' inspection records into a temporary Access file, then starts the player with the film and
    ''' that file. It relies on the fields set by the last CreateControlSelection call.
    ''' </summary>
    Friend Sub PrepareVideo(selectedIndex As Integer, tabDvdSelection As String, mpegFile As String, playerFile As String)

        Dim videoMdb As String
        Dim uRichtung As String
        Dim sSQL As String
        Dim sqlExec As String
        Dim sUa As String

        Dim dvdDaten As DataTable
        Dim dvdTabVideoDaten As DataTable
        Dim dvdTab2 As DataTable
        Dim videoDatenTable As DataTable

        Dim dsDvd As DataSet = Nothing
        Dim filmVideoData As DataTable
        Dim newVideoDataRow As DataRow

        Dim dvdRow As DataRow
        Dim newDvdRowVideo As DataRow
        Dim newDvdRow2 As DataRow

        'DVD Datentraeger erzeugen
        videoMdb = IO.Path.Combine(IO.Path.GetTempPath, "Kanal_Befahrungsfilmdaten.mdb")

        'check if target datasource - mdb - is writeable
        'if not, use different name ...
        Dim tmpSrc As String
        tmpSrc = videoMdb


        Dim sMsg As String = ""

        ' If the fixed temp file cannot be opened exclusively, a free numbered name with the same
        ' base is used instead.
        If [Shared].Tools.InOut.ExclusiveMode.ExclusiveAccessPossible(tmpSrc, sMsg) = False Then
            videoMdb = [Shared].Tools.InOut.GetNextFreeFilename(
                         IO.Path.Combine(IO.Path.GetTempPath, "Kanal_Befahrungsfilmdaten"), "mdb", False)
        End If

        ' The database starts from the embedded template; if extracting it fails, no player is
        ' started.
        If Not CreateDVDMDB(dsDvd, videoMdb) Then Exit Sub

        ' User's chosen direction - G,O,U...
        uRichtung = DataGis.Table(tabDvdSelection).GetRawValue("URichtung", selectedIndex).ToString

        ' Shafts have no inspection records to copy, so this whole block and the counter
        ' computation are skipped; _zaehler then keeps its current value.
        If _anlage <> "Schacht" Then

            sSQL = "SELECT Haltung,Video_Zählerstand,station{0},kürzel"
            'Ab Kanal 2016 wird der Video-Zählerstand sortabel gespeichert
            sSQL &= ",val(Video_Zählerstand) ""Video_Zählerstand_zahl"""
            sSQL &= ",Text_Steuerkürzel,Text_Schadenskürzel,Text_zu_Steuer,Text_zu_Schaden,Beschreibung{1} FROM {2}"
            ' {0} is the pipe key with double quotes doubled, and {1} is the list of direction
            ' letters to accept.
            Dim where As String = " WHERE haltung=""{0}"" and Richtung in ({1})"
            If StringExtensions.IsEqual(uRichtung, "U", True) Then
                sUa = """G"",""U"",""g"",""u"""
            Else
                sUa = """I"",""O"""
            End If
            where = String.Format(where, If(_anlageKey, "").Replace("""", """"""), sUa)


            ' tmpDVDSel1
            sqlExec = String.Format(sSQL, ",steuerkürzel", "", "Video") & where & " INTO tmpDVDSel1 NOSELECT"
            ' Placeholders: {0} adds the control-code column after station, {1} adds an extra
            ' column, {2} is the source table. This first query takes the main video records of
            ' the pipe.
            If Not AppGis.Execute(sqlExec, True) Then Exit Sub

            '' Abzweig Befahrungsdaten ermitteln ( keine Kanalfilm_tabelle mehr vorhanden )

            'tmpDVDSel2
            sqlExec = String.Format(sSQL, "", ",(Video_Zählerstand & ""#"" & station & ""#"" & kürzel) ""Redu_test""", "Abzweig") & where & " INTO tmpDVDSel2 NOSELECT"
            If Not AppGis.Execute(sqlExec, True) Then Exit Sub

            ' mögliche Dublikate löschen
            'tmpDVDSel3 erst erzeugen , dann ergänzen
            sqlExec = "select * from tmpDVDSel2 where not  Redu_test in (select (Video_Zählerstand & ""#"" & station & ""#"" & kürzel) ""Redu_test2"" from tmpDVDSel1) INTO tmpDVDSel3 NOSELECT"
            ' Branch records whose combined counter#station#code key already appears among the
            ' video records are dropped, so tmpDVDSel3 only adds entries that are not yet there.
            If Not AppGis.Execute(sqlExec, True) Then Exit Sub

            'Haltungsdaten in mdb
            filmVideoData = dsDvd.Tables("Film_Befahrungsdaten")
            dvdTabVideoDaten = DataGis.Table("tmpDVDSel1").GetDataTable

            ' Columns are copied by name into Film_Befahrungsdaten, so every query column other
            ' than the GIS key column has to exist in the template table.
            For Each dvdRow In dvdTabVideoDaten.Rows

                newDvdRowVideo = filmVideoData.NewRow

                For Each col As DataColumn In dvdTabVideoDaten.Columns
                    If col.ColumnName <> DataGis.KeyColName Then
                        newDvdRowVideo.Item(col.ColumnName) = dvdRow.Item(col.ColumnName)
                    End If
                Next

                filmVideoData.Rows.Add(newDvdRowVideo)
            Next

            'Abzweigdaten anfügen, die Schadenskürzel und GEfahrensymbole enthalten
            dvdTab2 = DataGis.Table("tmpDVDSel3").GetDataTable

            ' The helper key column used for the duplicate check is not part of the target table,
            ' so it is removed before copying.
            dvdTab2.Columns.Remove("Redu_test")

            For Each dvdRow In dvdTab2.Rows
                newDvdRow2 = filmVideoData.NewRow

                For Each col As DataColumn In dvdTab2.Columns
                    If col.ColumnName <> DataGis.KeyColName Then
                        newDvdRow2.Item(col.ColumnName) = dvdRow.Item(col.ColumnName)
                    End If
                Next

                filmVideoData.Rows.Add(newDvdRow2)
            Next

            ' The three temporary query tables are no longer needed once their rows sit in the
            ' dataset.
            DataGis.Table("tmpDVDSel1").Close()
            DataGis.Table("tmpDVDSel2").Close()
            DataGis.Table("tmpDVDSel3").Close()

            'Nur für Haltungen und Abzweige sollte ein Zählerstand angegeben werden
            'Bei AP/Schächten existiert kein Befahrungsanfangszählerstand
            If _anlage = "Video" OrElse _anlage = "Abzweig" Then
                If _zaehler Is Nothing Then
                    _zaehler = "0"
                End If
            ElseIf _anlage = "Haltung" Then
                'Anfangszählerstand sollte der kleinste Wert aus Befahrungsdaten-Zählerständen sein
                Dim xxx As Object
                ' For a pipe section the start counter is the smallest numeric counter among the
                ' copied rows; with no rows, Compute returns DBNull and the counter becomes "0".
                xxx = filmVideoData.Compute("MIN(Video_Zählerstand_zahl)", "")
                If xxx Is Nothing OrElse xxx Is DBNull.Value Then
                    _zaehler = "0"
                Else
                    Dim buf As Double = Val(xxx)
                    _zaehler = buf.ToString
                End If
            Else
                _zaehler = "0"
            End If


        End If


        ' Fill Film_Videodaten
        videoDatenTable = dsDvd.Tables("Film_Videodaten")

        ' Copies only the chosen row of the DVD selection into "tmpDVDSel"; a null table ends the
        ' method without a message.
        Dim dvdTable As CynoDor.Contracts.Gis.IGisData.ITable = DataGis.CreateTempTable(tabDvdSelection, "tmpDVDSel", selectedIndex)
        If IsNull(Of IGisData.ITable)(dvdTable) Then
            Exit Sub
        End If

        dvdDaten = dvdTable.GetDataTable()
        ' An empty copy ends the method with an info message, before any row is added or anything
        ' is saved.
        If dvdDaten.Rows.Count = 0 Then
            MessageBox.ShowInfo(DLG_0253)
            Exit Sub
        End If
        ' The DataRow is read first, so the table can be closed before its values are copied.
        dvdRow = dvdDaten.Rows(0)
        dvdTable.Close()

        newVideoDataRow = videoDatenTable.NewRow()
        newVideoDataRow.Item("Anlage") = dvdRow.Item("Anlage")
        newVideoDataRow.Item("Anlagentyp") = dvdRow.Item("Anlagentyp")
        newVideoDataRow.Item("URichtung") = dvdRow.Item("URichtung")
        newVideoDataRow.Item("Datenträger") = dvdRow.Item("Datenträger")
        newVideoDataRow.Item("Framerate") = dvdRow.Item("Framerate")
        newVideoDataRow.Item("Letzter_Frame") = dvdRow.Item("Letzter_Frame")
        newVideoDataRow.Item("TcFrameNR") = dvdRow.Item("TcFrameNR")
        newVideoDataRow.Item("MPEGFrameNR") = dvdRow.Item("MPEGFrameNR")
        'Nur für Haltungen und Abzweige sollte ein Zählerstand angegeben werden
        'Bei AP/Schächten existiert kein Befahrungsanfangszählerstand
        'Bei Haltungen sollte der Anfangszählerstand der kleinste Wert aus Befahrungsdaten-Zählerständen sein
        If _zaehler Is Nothing Then
            _zaehler = "0"
        End If
        ' Values shorter than five characters are padded by numeric value, so "120" becomes
        ' "00120"; longer values are stored unchanged.
        If Len(_zaehler) < 5 Then
            _zaehler = Format(Val(_zaehler), "00000")
        End If
        'Zeit setzen
        newVideoDataRow.Item("TC_Start") = _zaehler

        ' Together with Schlüssel, this records which table and which record the video belongs to.
        newVideoDataRow.Item("MI_Tabelle") = _anlage
        newVideoDataRow.Item("Schlüssel") = _anlageKey
        videoDatenTable.Rows.Add(newVideoDataRow)

        Try
            ' If saving the dataset to the temp file fails, the player is not started.
            Dim db As New AccDatabase(New AccSettings(videoMdb))
            If Not db.UpdateDataSet(dsDvd) Then
                Return
            End If
        Finally
        End Try

        ' The film path and the database path go to the player as two quoted arguments, so spaces
        ' in either path survive.
        Process.Start(playerFile, """" + mpegFile + """ """ + videoMdb + """")

    End Sub

    ''' <summary>
    ''' Extracts the embedded template to path, runs UpgradeKanalFilmMDB on it, and returns its
    ''' dataset through dsDvd; on a failed extraction dsDvd stays unchanged and the result is False.
    ''' </summary>
    Private Function CreateDVDMDB(ByRef dsDvd As DataSet, path As String) As Boolean
        Dim dbDvdMedia As New AccDatabase(New AccSettings(path))

        'Extract resource access-template-mdb
        If Resource.ExtractResource("Access2000.mdb", path) Then
            Dim db As New CynoDor.Data.UpgradeKanalFilmMDB(dbDvdMedia, False, False)
            dsDvd = dbDvdMedia.GetDataSet()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Refreshes the control selection and returns the data carrier of its first row, or an empty
    ''' string when no video matches.
    ''' </summary>
    Private Function GetDvdDatentraeger(ctlInfo As IGcfControlInfo) As String
        Dim tabDvdSelection As String

        CreateControlSelection(ctlInfo)
        tabDvdSelection = KarteiBl.GetSelectionNameControl(ctlInfo)

        If DataGis.Table(tabDvdSelection).Rows.Count > 0 Then
            Return DataGis.Table(tabDvdSelection).GetRawValue("Datenträger", 0).ToString
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Derives the record key, the type code and the optional direction and counter from the
    ''' current form table and record. It then builds the control's DVD selection filtered on Anlage
    ''' and Anlagentyp.
    ''' </summary>
    Private Sub CreateControlSelection(ctlInfo As IGcfControlInfo)

        Dim kezName As String = Nothing
        Dim richtungName As String = Nothing
        Dim counterName As String = Nothing

        ' The form's table name drives everything below; any table other than Haltung, Schacht,
        ' Video or Abzweig raises ERR_0074.
        _anlage = KarteiBl.GetDialogInfo().Tabelle

        Select Case _anlage
            Case "Haltung"
                kezName = "Haltung"
                _anlagenTyp = 1
            Case "Schacht"
                kezName = "Schachtnummer"
                _anlagenTyp = 3
            Case "Video", "Abzweig"
                kezName = "Haltung"
                richtungName = "richtung"
                counterName = "Video_Zählerstand"
                _anlagenTyp = 1
            Case Else
                Throw New Exception(ERR_0074)
        End Select

        Dim selectionName As String = KarteiBl.GetSelectionNameCurrent()
        ' Only row 0 of the current selection is used, so with several selected records the first
        ' one decides.
        _anlageKey = DataGis.Table(selectionName).GetRawValue(kezName, 0).ToString
        Dim selectionNameCtl As String = KarteiBl.GetSelectionNameControl(ctlInfo)
        ' Double quotes inside the key are doubled so that the key stays one quoted literal, for
        ' example H"1 becomes "H""1".
        Dim where As String = "DVD.Anlage=""" & _anlageKey.Replace("""", """""") & """ AND DVD.Anlagentyp=" & _anlagenTyp.ToString

        If Not richtungName Is Nothing Then
            _richtung = DataGis.Table(selectionName).GetRawValue(richtungName, 0).ToString
            If Not _richtung Is Nothing Then
                ' G, U, g and u fall through to the filter on u/U; any other value, including an
                ' empty one, filters on o/O and jumps past the u/U line.
                Select Case _richtung
                    Case "G"
                    Case "U"
                    Case "g"
                    Case "u"
                    Case Else
                        ' Wenn es Abzweige mit Verlauf > 0 gibt ist folgendes möglich:
                        ' - Anlage: Richtung O auf anderen Return auf O oder U schalten
                        ' - Richtung: Anlage sollte dann nicht auf geschlossen stehen???
                        where &= String.Format(" And Urichtung in ({0}o{0},{0}O{0})", ControlChars.Quote)
                        GoTo Fertig
                End Select
                where &= String.Format(" And Urichtung in ({0}u{0},{0}U{0})", ControlChars.Quote)
            End If
        End If
Fertig:
        ' Only video and branch forms supply a counter; for pipe sections and shafts _zaehler is
        ' not touched here.
        If Not counterName Is Nothing Then
            _zaehler = DataGis.Table(selectionName).GetRawValue(counterName, 0).ToString
        End If

        ' The filtered DVD rows are stored under the control's own selection name, which
        ' DvdStarter, ShowVideo and GetDvdDatentraeger read back.
        DataGis.CreateTempTable(DvdTabName, selectionNameCtl, where)
    End Sub

#End Region

End Class
End Namespace
