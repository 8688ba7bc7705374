Imports CynoDor.Contracts
Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports CynoDor.Contracts.Developer
Imports SenderFunctionEnum = CynoDor.Contracts.Developer.IKarteiBl.SenderFunctionEnum
Imports AddDataEventArgs = CynoDor.Contracts.Developer.IKarteiBl.AddDataEventArgs
Imports SaveDataEventArgs = CynoDor.Contracts.Developer.IKarteiBl.SaveDataEventArgs
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Developer.KarteiControl
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared.Tools
Imports CynoDor.Extensions.GisExtensions
Imports CynoDor.Developer.Kanal

Partial Public Class KarteiBL
    Implements Contracts.Developer.IKarteiBl

#Region "Interface: IKarteiBl"
#Region "Subklasse: EventHandler für IKarteiBl"
#Region "Neue Objekte*Nachfolgeobjekte"

    ''' <summary>
    ''' Neues Nachfolgeobjekt hinzufügen, Nachfolgeobjekt starten, Speichern und Löschen erlauben
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <remarks></remarks>
    Public Sub AddDialogBoxValue(controlInfo As GcfControlInfo)
        Dim innerDialogCtrlId As Integer
        '  Speichern in inneren Dialog, falls enthalten
        innerDialogCtrlId = CInt(GetInnerDialogCtrlId(controlInfo.Id))
        ' Pending edits in the inner dialog are saved and cleared before it is rebuilt for
        ' another record.
        If innerDialogCtrlId > 0 Then
            RaiseEvent SaveInnerDialog(innerDialogCtrlId)
            RaiseEvent CleanUpInnerDialog(innerDialogCtrlId)
        End If

        '  Checken, ob Beziehung m:1
        Dim linkId As Integer = CInt(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_3))
        ' Only a plain 1:n link, where Verbindung is 0, can take a new sub-record. Unions are
        ' rejected. The first link info is assumed to exist.
        Dim li As LinkInfo() = Gcf.LinkBL.GetLinkInfos(linkId, DlgInfo.Tabelle)
        If li(0).Verbindung <> 0 Then
            Throw New NotSupportedException(controlInfo.DebugInfo + Resources.Resources.ERR_0033)
        End If

        ' The parent record is saved first, so the key copied into the new child exists. A
        ' handler can cancel the save, and then nothing is added.
        Dim args As New SaveDataEventArgs With {.SenderFunction = SenderFunctionEnum.AddNewDialogBoxValue}
        SaveData(True, args)
        If args.Cancel Then Exit Sub

        ' The child's foreign key gets the parent's key value from the first row of the main
        ' table. Any control filter values are also pre-filled into the new record.
        Dim filter As New List(Of KeyValuePair(Of String, Object)) From {
            New KeyValuePair(Of String, Object)(li(0).NachTabKey, GetMainDataTable().Rows(0)(li(0).VonTabKey))
            }
        If controlInfo.Filter.IsNotEmpty Then
            filter.AddRange(controlInfo.GetFilterValues())
        End If

        DataGis.CreateTempTableFromNewRecord(li(0).NachTab, TmpSubdlgSelection, filter.ToArray)

        Dim eA As New AddDataEventArgs
        RaiseEvent AddNewDialogBoxValue(controlInfo, TmpSubdlgSelection, eA)
        ' When a handler cancels, the temporary table holds only the unsaved new record, so it
        ' is emptied and dropped.
        If eA.Cancel Then
            'nur gilt bei neuem Satz 
            DataGis.Table(TmpSubdlgSelection).DeleteAllRows()
            DataGis.Table(TmpSubdlgSelection).Drop()
            Exit Sub
        End If

        '  Neues Objekt starten
        Dim subKarteiBL As KarteiBL = DialogBoxHandler(controlInfo, 0, DialogBoxHandlerType.GetSubKarteiBL, Nothing)
        If subKarteiBL.IsNull Then Exit Sub
        RaiseEvent NewSubObjectExecute()

        ' neuen Datensatz nicht leer bleiben lassen -> AllowEdit -> Satz hängt im Dialog
        subKarteiBL.AddNewDialogBoxData = True

        If innerDialogCtrlId > 0 Then
            RaiseEvent RefreshInnerDialog(innerDialogCtrlId, subKarteiBL)
        Else
            RaiseEvent ShowSubDialog(controlInfo.Id, subKarteiBL)
        End If

        ' The parent takes over the child's lock state so it knows whether the application
        ' lock is still held.
        AppLockSave = subKarteiBL.AppLockSave

        ' Re-reading the current record refreshes the list so it shows the new sub-record.
        FetchRecord(DataPosition)

        ' evtl Kindwissen zurückstellen
        subKarteiBL.AddNewDialogBoxData = False
    End Sub


#End Region
#Region "Editieren von Nachfolgeobjekten"

    ''' <summary>
    ''' Nachfolgeobjekt ab-/umlenken zu dessen Löschen/Editieren
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <param name="index"></param>
    ''' <param name="currentRow"></param>
    ''' <remarks></remarks>
    Public Sub EditDialogBoxValue(controlInfo As GcfControlInfo, index As Integer, currentRow As DataRow)
        Dim innerDialogCtrlId As Integer
        '  Speichern in inneren Dialog, falls enthalten
        innerDialogCtrlId = CInt(GetInnerDialogCtrlId(controlInfo.Id))
        If innerDialogCtrlId > 0 Then
            RaiseEvent SaveInnerDialog(innerDialogCtrlId)
            RaiseEvent CleanUpInnerDialog(innerDialogCtrlId)
        End If
        ' Wissen des Nachfolgeobjekts anpassen (Abhängigkeit?)
        Dim subKarteiBL As KarteiBL = DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.GetSubKarteiBL, currentRow)
        ' Nothing comes back for a negative index, a missing primary key or a sub form that
        ' failed to initialise.
        If subKarteiBL.IsNull Then Exit Sub

        If innerDialogCtrlId > 0 Then
            RaiseEvent RefreshInnerDialog(innerDialogCtrlId, subKarteiBL)
        Else
            RaiseEvent ShowSubDialog(controlInfo.Id, subKarteiBL)

            ' Satzsperre in Basis-Instanz
            If subKarteiBL.DataGisCommitted AndAlso DataGis.Table(GetSelectionNameCurrent()).Open Then
                '  Löschen/Editieren von meinem Kind wurde bestätigt
                AppLockSave = subKarteiBL.AppLockSave
                '  Position in Datensatz
                FetchRecord(DataPosition)
            ElseIf subKarteiBL.AppLockSave Then
                ' When the child held the lock but committed nothing, the lock is released
                ' here.
                SetApplicationLock(False, AppLockSender.InitBL)
            End If
        End If
    End Sub

#End Region
#Region "Löschen von Dialogboxsätzen"

    ''' <summary>
    ''' Löschen von Nachfolgeobjekten
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <param name="index"></param>
    ''' <param name="currentRow">Datensatz für GetSubKarteiBl</param>
    ''' <remarks></remarks>
    Public Sub DeleteDialogBoxValue(controlInfo As GcfControlInfo, index As Integer, currentRow As DataRow)
        Dim isCancel As Boolean = False
        ' Ansonsten Fehler, wenn vorhanden
        DataGis.Table(TmpSubdlgSelection).Close()
        Dim subKarteiBL As KarteiBL = DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.GetSubKarteiBL, currentRow)
        If subKarteiBL.IsNull Then Exit Sub
        '  evtl Liste neu laden
        subKarteiBL.DeleteClicked(isCancel)
        ' A cancelled delete leaves the list and the lock untouched.
        If isCancel Then Exit Sub

        ' The child is cleaned up before the control's selection is rebuilt.
        subKarteiBL.CleanUp()

        '  Löschen von meinem Kind wurde bestätigt
        CreateSingleControlSelection(controlInfo)
        '  Position in Datensatz
        AppLockSave = subKarteiBL.AppLockSave
        FetchRecord(DataPosition)
    End Sub

#End Region
#Region "Behandlung IndexChange*Select Records"

    ''' <summary>
    ''' Verhalten beim Verändern der markierten Zeile in einer Dialogbox
    ''' - evtl Automatischen Inneren Dialog neu aufbauen
    ''' (entspr. aktuel gewähltem Dialogboxrecord)
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <param name="index"></param>
    ''' <param name="ctlIsActive"></param>
    ''' <param name="currentRow">Datensatz für GetSubKarteiBl</param>
    ''' <remarks>
    ''' Wird von Edit- und Deleteknopf benötigt (nicht von DialogHome und DialogEnd-Buttons)
    ''' </remarks>
    Public Sub DialogBoxIndexChanged(controlInfo As GcfControlInfo, index As Integer, ctlIsActive As Boolean,
                                      currentRow As DataRow)
        Dim innerDialogCtrlId As Integer
        '  Speichern in inneren Dialog, falls enthalten
        innerDialogCtrlId = CInt(GetInnerDialogCtrlId(controlInfo.Id))
        If innerDialogCtrlId > 0 Then
            RaiseEvent SaveInnerDialog(innerDialogCtrlId)
            RaiseEvent CleanUpInnerDialog(innerDialogCtrlId)
        End If
        ' Wissen des Nachfolgeobjekts anpassen (Abhängigkeit?)
        DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.IndexChangedNoSelection, currentRow)
        If innerDialogCtrlId > 0 Then
            Dim obj As KarteiBL = DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.GetSubKarteiBL, currentRow)
            RaiseEvent RefreshInnerDialog(innerDialogCtrlId, obj)
        End If
    End Sub

    ''' <summary>
    ''' Datensätze auswählen aus Dialogboxeinträgen in Basisdatentabelle?
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <param name="index"></param>
    ''' <param name="currentRow"></param>
    ''' <remarks></remarks>
    Public Sub SelectInMap(controlInfo As GcfControlInfo, index As Integer, currentRow As DataRow)
        DialogBoxHandler(controlInfo, index, DialogBoxHandlerType.IndexChangedWithSelection, currentRow)
    End Sub

    ''' <summary>
    ''' Dialogboxbehandlung - Datensätze auswählen aus Dialogboxeinträgen in Basisdatentabelle?
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <param name="index"></param>
    ''' <param name="handlerType"></param>
    ''' <returns></returns>
    Private Function DialogBoxHandler(controlInfo As GcfControlInfo, index As Integer,
                                      handlerType As DialogBoxHandlerType, currentRow As DataRow) As KarteiBL
        'Das Scrollen des DmeEnd und des DmeHome - Buttons
        'geht nur, wenn die Tabelle positioniert ist
        Dim FVal As String = Nothing ' Join: Fremdschlüsselwert
        Dim pKey As String = String.Empty ' PrimaryKey der Ziel-/Basisdaten(unter)-datentabelle
        Dim selName As String = Nothing
        Dim pSubKarteiBl As KarteiBL = Nothing

        ' A negative index means no row is selected.
        If index < 0 Then
            Return Nothing
        End If
        '  Verkürzen des Quelltext
        '  Erstellen der Namen
        Dim tmpExist As Boolean = DataGis.Table(TmpSubdlgSelection).Open

        ' An open temporary sub-dialog selection takes precedence over the control's own
        ' selection.
        If Not tmpExist Then
            selName = GetSelectionNameControl(controlInfo)
            Dim iTbl As IGisData.ITable = DataGis.Table(selName)
            ' A control selection that is not open yields Nothing.
            If Not iTbl.Open Then Return pSubKarteiBl
            pKey = iTbl.PrimaryKeyColumn
        Else
            ' Selektion für Sub-Dlg
            selName = TmpSubdlgSelection
            Dim iTbl As IGisData.ITable = DataGis.Table(TmpSubdlgSelection)
            pKey = iTbl.PrimaryKeyColumn
        End If
        ' Without a primary key the selected record cannot be located.
        If pKey.IsEmpty Then
            ' Kann nicht suchen
            Return pSubKarteiBl
        End If

        ' Create FVal 
        If {DialogBoxHandlerType.GetSubKarteiBL, DialogBoxHandlerType.IndexChangedWithSelection}.Contains(handlerType) Then
            ' A supplied row gives the key directly. Otherwise the key is read by position
            ' from the selection table.
            If currentRow.IsNotNull Then
                FVal = DataTools.GetRecValueS(currentRow, pKey)
            Else
                FVal = CStr(DataGis.Table(selName).GetRawValue(pKey, index))
            End If
        End If

        ' Every handler type other than GetSubKarteiBL only adjusts the map selection and the
        ' picture box, and always returns Nothing.
        If handlerType <> DialogBoxHandlerType.GetSubKarteiBL Then
            Dim NachTab As String
            If handlerType = DialogBoxHandlerType.IndexChangedWithSelection Then
                ' Selektion der Basisdatentabelle anpassen
                NachTab = GetNachTabByCondition(selName, selName, 0, controlInfo)
                ' Restricts the base table's selection to the single record with this key.
                DataGis.CreateSelectionMiFromTable(NachTab, pKey, New ArrayList From {FVal})
            End If

            ' Verändern der Image-Box
            Dim pictureBoxId As Integer = CInt(Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_10)))
            If pictureBoxId > 0 Then
                Dim imgPath As String = GetPictureBoxFilePath(controlInfo, selName, index)
                If imgPath IsNot Nothing Then
                    RaiseEvent ShowPicture(pictureBoxId, imgPath) ' Muss immer Bildpfad enthalten
                End If
            End If
            '  Ende Behandlung IndexChanged
            Return Nothing
        End If

        If FVal IsNot Nothing Then ' Avoids runtime error in selection object
            'das Lesen der abhängigen Daten geht nur,
            'wenn der Selektionssatz aktuell positioniert ist
            DataGis.CreateTempTable(selName, TmpSubdlgSelection, pKey, FVal, True)
            pSubKarteiBl = GetSubDialog(TmpSubdlgSelection, controlInfo)
            ' When no sub form could be created, the temporary table is closed so the next
            ' call does not pick it up through the open check above.
            If pSubKarteiBl.IsNull Then
                DataGis.Table(TmpSubdlgSelection).Close()
            End If
        End If
        Return pSubKarteiBl
    End Function

#End Region
#Region "Hinzufügen, Bearbeiten, Anzeigen"

    Private Sub AddDataTable(dt As DataTable)
        Dim allowNew, allowEdit, allowDelete As Boolean
        ' On a read-only form all three flags stay False.
        If Not IsReadOnly Then
            allowNew = dt.DefaultView.AllowNew
            allowEdit = dt.DefaultView.AllowEdit
            allowDelete = dt.DefaultView.AllowDelete
        End If

        ' A table is added only once, since the data set does not accept two tables with the
        ' same name. The flags captured before Add are written back afterwards.
        If KarteiDataSet.Tables(dt.TableName) Is Nothing Then
            KarteiDataSet.Tables.Add(dt)
            dt.DefaultView.AllowNew = allowNew
            dt.DefaultView.AllowEdit = allowEdit
            dt.DefaultView.AllowDelete = allowDelete
        End If
    End Sub

    Private Sub RemoveDataTable(tblName As String)
        If KarteiDataSet.Tables(tblName) IsNot Nothing Then
            KarteiDataSet.Tables.Remove(tblName)
        End If
    End Sub

    Public Function GetDialogBoxValues(controlInfo As GcfControlInfo,
                                       ByRef columns As List(Of GcfDialogInfo.Column),
                                       reload As Boolean) As DataTable
        ' DataSource setzen, ein bischen ColumnMatrix füllen
        Dim tableCount As Integer
        Dim dataTbl As DataTable = Nothing
        Dim nachTab As String = Nothing
        Dim li As LinkInfo() = GetDialogBoxLinkInfo(controlInfo)
        ' Without link info, the successor table comes from the SpecialSelectGetNachTab
        ' handler.
        If li Is Nothing Then
            RaiseEvent SpecialSelectGetNachTab(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Select_Nachfolgetabelle), nachTab)
        Else
            ' Bei Vereinigungen die letzte Poolvariable heranziehen
            tableCount = li.Length - 1
            nachTab = li(tableCount).NachTab
        End If

        Dim boxDlgInfo As GcfDialogInfo = Gcf.GetDialogInfo(nachTab, controlInfo.Filter)
        If boxDlgInfo IsNot Nothing Then
            Dim setAllowNew As Boolean = False
            columns = boxDlgInfo.ColList
            Dim selName As String = GetSelectionNameControl(controlInfo)
            ' A reload drops the cached table and re-reads it from the GIS. Only a reloaded
            ' table is added to the data set.
            If reload Then
                RemoveDataTable(selName)
                dataTbl = DataGis.Table(selName).GetDataTable ' Performance?
                setAllowNew = True
            Else
                dataTbl = KarteiDataSet.Tables(selName)
                If dataTbl Is Nothing Then
                    dataTbl = DataGis.Table(selName).GetDataTable()
                End If
            End If

            ' Unions are not editable, so no rows can be added.
            If li IsNot Nothing AndAlso li(tableCount).Verbindung <> 0 Then
                '  Vereinigungen sind nicht editierbar
                dataTbl.DefaultView.AllowNew = False
            End If

            dataTbl.DefaultView.AllowDelete = boxDlgInfo.Deletable
            ' NurLesen is applied after Deletable, so a read-only dialog always wins.
            If boxDlgInfo.NurLesen Then
                dataTbl.DefaultView.AllowNew = False
                dataTbl.DefaultView.AllowEdit = False
                dataTbl.DefaultView.AllowDelete = False
            End If
            If setAllowNew Then
                AddDataTable(dataTbl)
            End If
        End If
        ' Returns Nothing when there is no dialog info for the successor table.
        Return dataTbl
    End Function
#End Region
#End Region
#Region "Behandlung Dokumentenbox"
    ''' <summary>
    ''' Wird benötigt um neue Dokumente per Doppelklick anzufügen
    ''' </summary>
    Public Sub AddDocumentBoxValue(controlInfo As GcfControlInfo)
        Dim mainTab As DataTable = GetMainDataTable()
        ' Achtung: Attribut Dokumenteliste befindet sich in Selektions-/KarteiDataSet, aber nicht in Basisdatentabelle[!]
        Dim selName As String = GetSelectionNameControl(controlInfo)
        ' The document list lives only in the data set, so this table must already be loaded
        ' there.
        Dim docTab As DataTable = KarteiDataSet.Tables(selName)

        Dim linkId As Integer = CInt(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_3))
        Dim li As LinkInfo() = Gcf.LinkBL.GetLinkInfos(linkId, DlgInfo.Tabelle)
        Dim keyFrom As String = li(0).VonTabKey
        Dim keyTo As String = li(0).NachTabKey
        Dim newRow As DataRow = docTab.NewRow
        ' The new row gets the parent's key value. It exists only in the data set until it is
        ' saved.
        newRow.Item(keyTo) = mainTab.Rows(0)(keyFrom)
        docTab.Rows.Add(newRow)
    End Sub

    ''' <summary>
    ''' Rückgabe der Datensätze welche in der Dokumentenbox eingetragen wurden
    ''' Wird bei initialisierung mit Prim_Key aufgefüllt, und wenn ein Dokument hinzugefügt wird
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <returns></returns>
    Public Function GetDocumentBoxValues(controlInfo As GcfControlInfo, ByRef colList As List(Of GcfDialogInfo.Column)) As DataTable
        colList = controlInfo.GetColumns()

        Dim selName As String = GetSelectionNameControl(controlInfo)
        Dim docTab As DataTable = KarteiDataSet.Tables(selName)

        '  Achtung: Attribut Dokumenteliste befindet sich in Selektions-/KarteiDataSet, aber nicht in Basisdatentabelle[!]
        '  bei Vereinigung nicht gefüllt
        If docTab Is Nothing Then
            docTab = GetSelectionValues(controlInfo)
        End If

        If IsReadOnly Then
            '  Vereinigungen sind nicht editierbar
            docTab.DefaultView.AllowNew = False
            docTab.DefaultView.AllowEdit = False
            docTab.DefaultView.AllowDelete = False
        End If
        Return docTab
    End Function

    ''' <summary>
    ''' nur gespeicherte Einträge
    ''' wird in New Sql benötigt (bei Vereinigungen)
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <returns></returns>
    Private Function GetSelectionValues(controlInfo As GcfControlInfo) As DataTable
        Dim selName As String = GetSelectionNameControl(controlInfo)
        Return DataGis.Table(selName).GetDataTable
    End Function

    Public Function GetDocumentBoxFilePath(controlInfo As IGcfControlInfo) As String Implements IKarteiBl.GetDocumentBoxFilePath
        Dim linkId As Integer = CInt(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_3))
        Dim li As LinkInfo() = Gcf.LinkBL.GetLinkInfos(linkId, DlgInfo.Tabelle)
        Dim nachTab As String = li(0).NachTab
        Dim path As String = DataGis.Table(nachTab).FilePath

        ' Documents default to the directory of the linked table's file, or to the application
        ' path when there is none.
        Dim rootPath As String = IO.Path.GetDirectoryName(path)
        If String.IsNullOrEmpty(rootPath) Then
            rootPath = Globals.Info.AppPath
        End If

        Dim docuPath As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Docu_Pfad)

        If Not String.IsNullOrEmpty(docuPath) Then
            'wenn RootPfad gesetzt und Docu-Pfad relativ, wird er relativ zum Rootpfad ausgewertet
            If Not docuPath.StartsWithIC("\\") AndAlso docuPath.IndexOf(":\") <> 1 Then
                docuPath = IO.Path.Combine(rootPath, docuPath)
            End If
        Else
            docuPath = rootPath
        End If
        Return docuPath
    End Function

    Public Function GetDocumentBoxFile(controlInfo As GcfControlInfo, index As Integer) As String
        Dim selName As String = GetSelectionNameControl(controlInfo)
        Dim dwList As DataView = KarteiDataSet.Tables(selName).DefaultView
        ' Hinweis: KarteiDataSet.Tables(selTbl).Columns(0).ColumnName erstzen durch nachTable.Column(1).Name
        Dim docColumn As String = DataGis.Table(selName).Column(1).Name
        ' The index counts rows in the view's sort and filter order, not in the table's row
        ' order.
        Dim dwRV As DataRowView = dwList(index)
        Return FileName(controlInfo, docColumn, dwRV)
    End Function

    Public Function FileName(controlInfo As GcfControlInfo, docCol As String, row As DataRowView) As String
        If row Is Nothing OrElse IsDBNull(row(docCol)) Then
            Return Nothing
        End If

        Dim fName As String = CStr(row(docCol))
        Return GetFileName(fName, GetDocumentBoxFilePath(controlInfo))
    End Function

    Public Function FileName(docCol As String, docuTable As String, row As DataRowView) As String
        If row Is Nothing OrElse IsDBNull(row(docCol)) Then
            Return Nothing
        End If

        Dim fName As String = CStr(row(docCol))
        Return GetFileName(fName, MultiEditorBoxBL.GetDocumentBoxFilePath(docuTable))
    End Function

    Private Function GetFileName(fName As String, rootPath As String) As String
        ' Hyperlinks are returned unchanged.
        If Not Regexp.IsHyperLink(fName) Then
            ' A relative name is combined with the root without checking that the file exists.
            If Not fName.StartsWithIC("\\") AndAlso InStr(fName, ":\") = 0 Then
                Return IO.Path.Combine(rootPath, fName)
            ElseIf IO.File.Exists(fName) OrElse IO.Directory.Exists(fName) Then
                ' FileInfo normalises the path, so "C:\a\..\b.pdf" becomes "C:\b.pdf".
                Dim fInfo As New IO.FileInfo(fName)
                Return fInfo.FullName
            Else
                Return fName ' Keine Datei -> Fehler in KarteiBo
            End If
        Else
            Return fName ' Hyperlink "http://..."
        End If
    End Function

    Public Sub DocumentBoxIndexChanged(controlInfo As GcfControlInfo, index As Integer, ctlIsActive As Boolean)
        'Verändern der Imagebox
        Dim pictureBoxId As Integer = CInt(Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_10)))
        If pictureBoxId > 0 Then
            ' Setzen der Tabelle
            Dim imgPath As String
            ' A negative index clears the picture by passing an empty path.
            If index < 0 Then
                ' Bild entfernen
                imgPath = ""
            Else
                Dim selName As String = GetSelectionNameControl(controlInfo)
                imgPath = GetPictureBoxFilePath(controlInfo, selName, index)
            End If
            If imgPath IsNot Nothing Then
                RaiseEvent ShowPicture(pictureBoxId, imgPath)
            End If
        End If
    End Sub

    Private Function GetInnerDialogCtrlId(dialogBoxId As Long) As Long
        ' Konvention [!] - "dialogID=* & Funktion=*Itm_15=...*"
        ' -> wir suchen nach dem Innendialogcontrol, dessen Itm_15 mit der gesuchten dialogBoxId übereinstimmt
        Dim condition As String = String.Format("DialogID = {0} AND TYP = '{1}' AND Funktion LIKE '*{2}={3}*'",
                                                DlgInfo.ID, "InnerDialog", IGcfControlInfo.ItemNameEnum.Itm_15, dialogBoxId)
        Dim innerCtrlInfos As List(Of IGcfControlInfo) = Gcf.GetControlInfos(condition)
        ' Enummentieren, um das passende zu finden
        If innerCtrlInfos.IsNull Then
            Return 0
        End If

        For Each ctlInfo As IGcfControlInfo In innerCtrlInfos
            If ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_15).ConvertTo(0) = dialogBoxId Then
                Return ctlInfo.Id
            End If
        Next
        Return 0
    End Function

#End Region
#Region "Spezielle Behandlungen"
#Region "Bildbox mit Laufnummer"

    ''' <summary>
    ''' Bildpfad für Button "BildAnzeigen" aus aktuell vorhandener Basisdatentabelle
    ''' </summary>
    ''' <param name="ctlInfo"></param>
    ''' <returns></returns>
    Public Function GetPictureBoxFilePath(ctlInfo As GcfControlInfo) As String
        ' Only PictureBox controls are allowed. The path is read from row 0 of the current
        ' selection.
        If ctlInfo.Typ <> "PictureBox" Then
            Dim errMsg As String = Resources.Resources.ERR_0034
            Throw New NotSupportedException(ctlInfo.DebugInfo + errMsg)
        End If

        Return GetPictureBoxFilePath(ctlInfo, GetSelectionNameCurrent(), 0)
    End Function

    ''' <summary>
    ''' Bildpfad aus vorhandenem Datensatz (Selektionstabelle) lesen (ohne Pfad in Dbspalte in DB)
    ''' </summary>
    ''' <param name="ctlInfo"></param>
    ''' <param name="tableName"></param>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks>Lesen ohne Datenbanktreiber</remarks>
    Public Function GetPictureBoxFilePathFromTable(ctlInfo As GcfControlInfo, tableName As String, index As Integer) As String
        Dim dbCol As String = ""
        ' The current selection uses the control's own DbSpalte column, and other tables use
        ' the column named in Itm_11.
        If GetSelectionNameCurrent() = tableName Then 'Zeile
            dbCol = ctlInfo.DbSpalte
        End If
        If dbCol = "" Then 'Spalte
            dbCol = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_11)
        End If
        ' Without an image column there is no path.
        If dbCol = "" Then
            Return Nothing
        End If

        ' Rows are ordered by row id, so the index is a position in that order.
        Dim dv As DataView = If(KarteiDataSet.Tables(tableName) Is Nothing, Nothing, New DataView(KarteiDataSet.Tables(tableName), "", DataGis.RowId, DataViewRowState.CurrentRows))
        Dim imgPath As String
        ' An index beyond the loaded rows is read directly from the GIS table.
        If Not dv Is Nothing AndAlso (index <= dv.Count - 1) Then
            imgPath = DataTools.GetTrimmedRecValueS(dv(index), dbCol)
        Else
            imgPath = CStr(DataGis.Table(tableName).GetRawValue(dbCol, index))
        End If

        Return imgPath.Trim
    End Function

    Public Function GetPictureBoxFilePath(ctlInfo As GcfControlInfo, tableName As String, index As Integer) As String
        ' Unterscheidung zwischen verschiedenen Situationen (GIS):
        ' Wenn in Tabelle eine mappable Tabelle geöffnet ist, die Datenbanksätze zuordnet, zu denen Bildpfade vorhanden sind,
        ' kann direkt auf Datenbank zugegriffen werden (GetRawValue[...]) oder wenn die Selectionsnamen noch bekannt sind
        ' über DataRows, die in CreateSelectionMiFromTable erstellt worden sind


        Dim docuFullPath As String = Nothing
        ' A fixed path in Itm_33 overrides the value from the image column.
        Dim imgPath As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Itm_33)
        If String.IsNullOrEmpty(imgPath) Then ' nicht Itm_33 – Funktion
            imgPath = GetPictureBoxFilePathFromTable(ctlInfo, tableName, index)
        End If
        ' A path is used as it stands when it has a drive letter, with ":\" at position 1 as
        ' in "D:\Img\a.jpg", or starts with the UNC prefix "\\".
        If Not String.IsNullOrEmpty(imgPath) AndAlso (imgPath.IndexOf(":\") = 1 OrElse imgPath.IndexOf("\\") = 0) Then
            'Entweder "D:\....." oder UNC \\Rechenername\pfad
            docuFullPath = imgPath

        Else
            ' A relative image path is first tried against the configuration file's directory.
            ' A hit there returns at once, without Docu_Pfad being applied.
            Dim path As String = IO.Path.GetDirectoryName(Gcf.Path)
            'When <imgPath> is a relative path, try getting the image from the configuration directory
            If IO.Directory.Exists(path) AndAlso Not String.IsNullOrEmpty(imgPath) Then
                Dim sourceFile As String = IO.Path.Combine(path, imgPath)
                If IO.File.Exists(sourceFile) Then Return sourceFile
            End If
            If String.IsNullOrEmpty(docuFullPath) Then
                ' For the current selection the dialog's own table file sets the base
                ' directory.
                If GetSelectionNameCurrent() = tableName Then
                    docuFullPath = DataGis.Table(DlgInfo.Tabelle).FilePath
                End If

                If String.IsNullOrEmpty(docuFullPath) Then
                    'if temp table, try base table
                    If DataGis.Table(tableName).Temporary Then
                        If DataGis.Table(tableName).Mappable AndAlso MiDataGIS.Table(tableName).Open Then
                            tableName = MiDataGIS.Table(tableName).ToMiTable.MappableTable
                            If DataGis.Table(tableName).Temporary Then
                                tableName = MiDataGIS.Table(tableName).ToMiTable.MappableTable
                            End If
                        Else
                            ' Other selections are mapped back to their base table by name.
                            ' When no base table is found, this throws.
                            tableName = GetBaseTableNameFromSelectionName(tableName)
                            If String.IsNullOrEmpty(tableName) Then
                                Throw New NotImplementedException(ctlInfo.DebugInfo + Resources.Resources.ERR_0035)
                            End If
                        End If
                    End If
                    docuFullPath = DataGis.Table(tableName).FilePath
                End If
            End If

            ' Returning Nothing here, unlike the "" returned at the end, makes callers skip
            ' ShowPicture instead of clearing the picture.
            If Not IO.File.Exists(docuFullPath) Then Return Nothing
            If String.IsNullOrEmpty(imgPath) Then
                imgPath = ""
            End If

            docuFullPath = IO.Path.GetDirectoryName(docuFullPath)
            Dim docuPath As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Docu_Pfad)
            If Not String.IsNullOrEmpty(docuPath) Then
                'wenn Docu-Pfad gesetzt und Teil-Pfad im ImageColumn relativ, wird er relativ zum Docu-Pfad ausgewertet
                'Falls rootPath nicht gesetzt, richtet sich der Imageordner nach rootPath = 'GcfPfad
                If Not docuPath.StartsWithIC("\\") AndAlso docuPath.IndexOf(":\") <> 1 Then
                    docuFullPath = IO.Path.Combine(docuFullPath, docuPath, imgPath)
                Else
                    docuFullPath = IO.Path.Combine(docuPath, imgPath)
                End If
            Else
                docuFullPath = IO.Path.Combine(docuFullPath, imgPath)
            End If
        End If
        ' An empty string, not Nothing, tells callers to clear the picture box when the
        ' resolved file is missing.
        Return If(IO.File.Exists(docuFullPath), docuFullPath, "")
    End Function


#End Region
#Region "DialogButtonHandler"

    ''' <summary>
    ''' Erstellen des Sub-Karteiblattes
    ''' </summary>
    ''' <param name="controlInfo">Info</param>
    ''' <param name="selname">Selektionsname (nicht Tabellenname) der Tabelle wo die Suchergebnisse stehen</param>
    ''' <returns></returns>
    Public Function DialogButtonHandler(controlInfo As GcfControlInfo, ByRef selname As String) As KarteiBL
        Dim linkInfos As LinkInfo() = GetDialogBoxLinkInfo(controlInfo)
        If linkInfos IsNot Nothing Then

            Dim vonName As String = GetSelectionNameCurrent()
            selname = GetSelectionNameControl(controlInfo)
            ' Builds the selection of linked records from the current selection.
            DataGis.CreateTempTable(vonName, selname, linkInfos)

            ' reagieren, wenn kein Inhalt entsteht
            If DataGis.Table(selname).Rows.Count > 0 Then
                'notwendig fürs RefreshSubSelection
                _dialogButtonControlInfo = controlInfo
                Return GetSubDialog(selname, controlInfo)
            End If
            Return Nothing
        End If
        ' Fehlermeldung
        Throw New Exception(String.Format(Resources.Resources.ERR_0036, controlInfo.Typ, controlInfo.Id))
    End Function

    Public Sub CleanSelection(selname As String)
        ' Only temporary tables registered in the selection manager are closed and forgotten.
        If SelectionNameManager.ContainsTempTable(selname) Then
            DataGis.Table(selname).Close()
            SelectionNameManager.Remove(selname)
        End If
    End Sub

    Private Function GetSubDialog(tableName As String,
                                 controlInfo As GcfControlInfo) As KarteiBL
        Dim vonTab As String = Nothing
        Dim nachTab As String = Nothing
        Dim nextGcf As Gcf = Gcf
        Dim li As LinkInfo() = GetDialogBoxLinkInfo(controlInfo)
        ' Without link info, the Select_Nachfolgetabelle function item must be set, and the
        ' special select handlers supply both tables.
        If li.IsNull Then
            Dim sel = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Select_Nachfolgetabelle)
            If sel.IsEmpty Then ' emtpy string check because it could be empty in old SYS versions.
                Throw New Exception(String.Format(Resources.Resources.ERR_0037, controlInfo.Typ.ToString, controlInfo.Id))
            End If
            RaiseEvent SpecialSelectGetVonTab(sel, vonTab)
            RaiseEvent SpecialSelectGetNachTab(sel, nachTab)
        Else
            Dim tableCount As Integer = li.Length - 1
            nachTab = li(tableCount).NachTab

        End If

        ' Nachfolgetabelle kann dynamisch bestimmt werden
        nachTab = GetNachTabByCondition(tableName, nachTab, 0, controlInfo)

        Dim dlgName As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Dialog)
        Dim lizenzStatus As Boolean = VollLizenz ' Default Vollstatus bzw. Vollstatus bei alten Versionen.
        ' Wird AUTOKARTEI aufgerufen wird immer die Nachfolgetabelle [nachTableName] übergeben!
        If dlgName IsNot Nothing AndAlso dlgName.IsEqual("AUTOKARTEI", True) Then
            Dim gcfPath As String = GetGcfPath(nachTab)
            nextGcf = New Gcf(gcfPath)
            Globals.Info.CheckLicense(nextGcf)
        End If

        ' When called with the temporary sub-dialog table itself, the selection is not
        ' rebuilt.
        If tableName <> TmpSubdlgSelection Then
            If Not dlgName.IsEqual("AUTOKARTEI", True) Then
                DataGis.CreateTempTableFromTable(tableName, TmpSubdlgSelection, nachTab)
            Else
                'the selection engine doesn't support temporary tables linking when a seoncd level Autokartei Dialog is called
                'So usually for spatial selection second level.
                DataGis.CreateSelectionFromTable(tableName, nachTab)
            End If
        End If

        ' Dialoglevel der neuen Instanz muss nun um 1 erhöht werden
        Dim newDialogLevel As Integer = DialogLevel + 1
        Dim pkMan As New KarteiBL(lizenzStatus)

        ' A child of an instance that holds any lock is marked as locked through its base.
        If AppLockInit OrElse AppLockFetch OrElse AppLockSave Then
            pkMan.AppLockBase = True
        End If

        ' Dialog requests of the child are forwarded through this instance's events.
        AddHandler pkMan.YesOrNoDialog, AddressOf RaiseYesOrNoDialog
        AddHandler pkMan.ShowMessage, AddressOf RaiseShowMessage
        AddHandler pkMan.ShowPrimKeyDlg, AddressOf RaiseShowPrimKeyDlg

        AddHandler pkMan.RefreshSubSelection, AddressOf HandleRefreshSubSelection
        ' The child shares this instance's selection names.
        pkMan.ParentSelNameManager = SelectionNameManager

        ' A result of 0 or less from Init means the sub form could not be set up, and Nothing
        ' is returned.
        If pkMan.Init(nextGcf, MainGis, newDialogLevel, nachTab) > 0 Then
            AddHandler pkMan.RunMapBasicAutokartei, AddressOf ShowMapBasicAutokartei

            '  um Mehrbenutzerprobleme zu minimieren wird nur bei AutoKarteien aufgerufen
            pkMan.DlgInfo.Docking = IGcfDialogInfo.DockingType.None
            pkMan.EntryDialogLevel = EntryDialogLevel
            Return pkMan
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Liefert die EntryDBTable. Wenn nicht vorhanden - Discard.
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="nachTab"></param>
    ''' <param name="index"></param>
    ''' <param name="controlInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNachTabByCondition(tableName As String, nachTab As String, index As Integer, controlInfo As IGcfControlInfo) As String
        Dim col As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Bedingung_Spalte)
        ' Both a condition column and a condition are required. Otherwise the given table
        ' stays.
        If col.IsEmpty Then
            Return nachTab
        End If
        Dim cond As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Bedingung)

        If cond.IsEmpty Then
            Return nachTab
        End If
        ' Shortcut Bedingung aus der Basisdatentabelle lesen
        Dim eqVal As String = CStr(DataGis.Table(tableName).GetRawValue(col, index))
        If eqVal.IsEmpty Then
            Return nachTab
        End If
        ' The condition has the form "value=table,value=table". For example,
        ' "1=pipes,2=valves" with the value "2" gives "valves". No match keeps the given
        ' table.
        Dim vals() As String = cond.Split(","c)
        For Each entry As String In vals
            Dim pair As String() = entry.Split("="c)
            If pair(0) = eqVal Then
                nachTab = pair(1)
                Exit For
            End If
        Next
        Return nachTab
    End Function

#End Region
#End Region
#End Region
#Region "Helper Functions"

    Public Function GetGcfPath(tableName As String) As String
        ' The configuration file name is looked up by table name in gmGroupTable and resolved
        ' against the application path.
        Dim configFile As String = MiDataGIS.Table("gmGroupTable").ExecuteScalar(
            $"Select {"ConfigFileName"} From {"gmGroupTable"} Where {"TableName"} = {MiDataGIS.HandleQuotes(tableName)}", True)
        Return IO.Path.Combine(Globals.Info.AppPath, configFile)
    End Function

    Private Sub HandleRefreshSubSelection()
        ' Does nothing until DialogButtonHandler has built a non-empty selection.
        If _dialogButtonControlInfo Is Nothing Then Return
        Dim linkInfos As LinkInfo() = GetDialogBoxLinkInfo(_dialogButtonControlInfo)
        If linkInfos IsNot Nothing Then
            Dim vonName As String = GetSelectionNameCurrent()
            Dim selName As String = GetSelectionNameControl(_dialogButtonControlInfo)
            ' Rebuilds the link selection, then the temporary sub-dialog table over the last
            ' link's successor table.
            DataGis.CreateTempTable(vonName, selName, linkInfos)
            DataGis.CreateTempTableFromTable(selName, TmpSubdlgSelection, GetNachTabByCondition(selName, linkInfos(linkInfos.Length - 1).NachTab, 0, _dialogButtonControlInfo))
        End If
    End Sub

#End Region

End Class
