' Moves values between dialog controls described by IGcfControlInfo and the current record: it
' reads bound columns or temporary function values, and writes edits through SetCurrentValue with
' before and after events. It also copies a chosen lookup row into the control's column and into
' dependent EditBoxes. It checks a changed primary key for duplicates and builds header lists with
' a computed title column. Drop-table controls follow a fixed order: GetDropTableInfo resolves the
' link table, key and display columns, GetDropTableValues loads rows with a VALUECOL display
' column, and SetTableDataValue later writes the chosen row's key back. Temporary tables tmpDrop
' and tmpPrimaryCol are opened through DataGis and closed again here.
Option Explicit On

Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports LinkVerbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung
Imports ITable = CynoDor.Contracts.Gis.IGisData.ITable
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared.Error
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data.Access
Imports CynoDor.Developer.Features
Imports CynoDor.Developer.Functions
Imports CynoDor.Shared
Imports CynoDor.Extensions
Imports CynoDor.Resources.Resources

Imports System.Windows.Forms


Partial Public Class KarteiBL
    Implements IKarteiBl

#Region "Events"


#End Region

#Region "Methods"

#Region "GetDataValue"

    ''' <summary>
    ''' Returns the value the control shows. Label and the listed input types read their bound
    ''' column, or fall back to a temporary function value keyed by control Id when no column is
    ''' set. MultiTextBox reads a memo value whose source is named by its MultiText item instead of
    ''' DbSpalte.
    ''' </summary>
    Public Function GetDataValue(ByVal controlInfo As IGcfControlInfo) As Object
        Try
            Select Case controlInfo.Typ
                Case "Label"
                    If controlInfo.DbSpalte = "" Then
                        Return UpdateFunctionsBL.GetTempFunctionValue(controlInfo.Id)
                    Else
                        Return GetCurrentValue(controlInfo.DbSpalte)
                    End If
                Case "EditBox", "BrowseBox", "BrowseFileBox", "CheckBox", "DropList", "DropTable", "StyleBox", "TreeBox"
                    If controlInfo.DbSpalte = "" Then
                        Return UpdateFunctionsBL.GetTempFunctionValue(controlInfo.Id)
                    Else
                        Return GetCurrentValue(controlInfo.DbSpalte)
                    End If
                Case "MultiTextBox"
                    Dim dbSpalteMemo As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.MultiText)
                    Return GetCurrentMemoValue(dbSpalteMemo)

                Case Else
                    Dim s As String = ERR_0026
                    s = String.Format(s, "GetDataValue")
                    Throw New NotSupportedException(controlInfo.DebugInfo() & s)
            End Select
        Catch ex As Exception
            ' Every failure is rethrown with the control's debug info prepended and the original
            ' kept as inner exception. This includes the NotSupportedException from the default
            ' case, whose message then carries that prefix twice.
            Throw New Exception(controlInfo.DebugInfo() & ex.Message, ex)
        End Try
    End Function


#End Region

#Region "SetDataValue"

    ''' <summary>
    ''' Only the listed types are written here; DropTable must go through SetTableDataValue. Label,
    ''' StyleBox and TreeBox reach the default case and throw.
    ''' </summary>
    Public Function SetDataValue(ByVal controlInfo As IGcfControlInfo, ByRef value As String, ByRef exceptionMessage As String) As String
        Select Case controlInfo.Typ
            Case "EditBox", "BrowseBox", "BrowseFileBox", "CheckBox", "DropList", "MultiTextBox"
                If Not IsReadOnly Then
                    Dim stopSetValue As Boolean = False
                    ' A BeforeSetDataValue handler can change value (ByRef) or set stopSetValue to
                    ' cancel; a cancelled write returns the unchanged current value.
                    RaiseEvent BeforeSetDataValue(controlInfo, value, stopSetValue)
                    If stopSetValue Then Return GetDataValue(controlInfo)
                    Dim resultValue As String
                    If controlInfo.Typ = "MultiTextBox" Then
                        Dim tab As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.MultiText)
                        resultValue = SetCurrentValue(tab, value, exceptionMessage, "MultiTextBox")
                    Else
                        resultValue = SetCurrentValue(controlInfo.DbSpalte, value, exceptionMessage)
                    End If
                    ' AfterSetDataValue gets the value re-read after writing, which may differ
                    ' from what was passed in.
                    RaiseEvent AfterSetDataValue(controlInfo, GetDataValue(controlInfo))
                    If controlInfo.Typ = "CheckBox" Then
                        ' CheckBox results must be convertible by CBool, otherwise this line
                        ' throws after the value is already stored.
                        RaiseEvent CheckBoxExecute(controlInfo, CBool(resultValue))
                    End If
                    Return resultValue
                Else
                    ' In read-only mode nothing is written and no events fire; the caller simply
                    ' gets the current value back.
                    Return GetDataValue(controlInfo)
                End If
            Case "DropTable"
                Throw New NotSupportedException(controlInfo.DebugInfo() & ERR_0027)
            Case Else
                Throw New NotSupportedException(controlInfo.DebugInfo() & String.Format(ERR_0026, "SetDataValue"))
        End Select
    End Function

#End Region

#Region "SetTableDataValue"
    ''' <summary>
    ''' Stores the key of the row chosen in a lookup control. Returns Nothing when a
    ''' BeforeSetTableDataValue handler cancels.
    ''' </summary>
    Public Function SetTableDataValue(ByVal controlInfo As GcfControlInfo, ByVal valRow As DataRow, ByRef exceptionMessage As String) As String
        Dim stopSetValue As Boolean
        RaiseEvent BeforeSetTableDataValue(controlInfo, valRow, stopSetValue)
        If stopSetValue Then Return Nothing

        Dim resultValue As String
        Select Case controlInfo.Typ
            Case "DropTable"
                Dim drpInfo As DropTableInfo = GetDropTableInfo(controlInfo)
                ' The key column of valRow comes from GetDropTableInfo, so valRow must contain
                ' LinkTabKeyColName.
                resultValue = SetCurrentValue(controlInfo.DbSpalte, valRow(drpInfo.LinkTabKeyColName).ToString, exceptionMessage)
                ' Dependent controls are updated only when the write reported no error through
                ' exceptionMessage.
                If ObjectExtensions.IsNull(exceptionMessage) Then
                    RaiseEvent AfterSetTableDataValue(controlInfo, valRow)
                    UpdateTableDataValue(controlInfo, valRow, exceptionMessage)
                End If
            Case "StyleBox"
                Dim drpInfo As DropTableInfo = GetDropTableInfo(controlInfo)
                resultValue = SetCurrentValue(controlInfo.DbSpalte, valRow(drpInfo.LinkTabKeyColName).ToString, exceptionMessage)
                If ObjectExtensions.IsNull(exceptionMessage) Then
                    RaiseEvent AfterSetTableDataValue(controlInfo, valRow)
                    UpdateTableDataValue(controlInfo, valRow, exceptionMessage)
                End If
            Case "TreeBox"
                ' TreeBox rows are keyed by the ListField item rather than by drop-table info.
                Dim sKey As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListField)
                resultValue = SetCurrentValue(controlInfo.DbSpalte, valRow(sKey).ToString, exceptionMessage)
                If ObjectExtensions.IsNull(exceptionMessage) Then
                    RaiseEvent AfterSetTableDataValue(controlInfo, valRow)
                    UpdateTableDataValue(controlInfo, valRow, exceptionMessage)
                End If
            Case Else
                Throw New NotSupportedException(controlInfo.DebugInfo() & String.Format(ERR_0026, "SetDropTableDataValue"))
        End Select

        Return resultValue

    End Function

#End Region

#Region "CheckPrimaryKey"

    ''' <summary>
    ''' Runs a duplicate check only when the control is bound to the dialog's key column and the
    ''' value differs from the value originally loaded. It returns a warning text when the key
    ''' already exists, otherwise Nothing.
    ''' </summary>
    Public Function CheckPrimaryKey(ByVal ctlInfo As GcfControlInfo, ByVal value As Object) As String
        Dim dt As DataTable
        Dim originalValue As String
        If DlgInfo.Schluesselspalte = ctlInfo.DbSpalte Then
            dt = GetMainDataTable()
            ' Reads the first row of the main table, so that table must hold at least one row
            ' here.
            originalValue = GetOriginalValue(dt.Rows(0), ctlInfo.DbSpalte)
            If originalValue <> CStr(value) Then
                Return CheckPrimaryKey(DlgInfo.Tabelle, ctlInfo.DbSpalte, CStr(value))
            End If
        End If
        Return Nothing
    End Function

    Private Function CheckPrimaryKey(ByVal tableName As String, ByVal colName As String, ByVal value As String) As String
        Dim exceptionMessage As String = Nothing
        Dim table As ITable

        ' Builds a temporary table of the rows whose colName equals value; any row found means the
        ' key is already used.
        table = DataGis.CreateTempTable(tableName, "tmpPrimaryCol", colName, value, True)
        If table.IsNotNull() Then
            If table.Rows.Count > 0 Then
                exceptionMessage = String.Format(WRN_0011, colName, DlgInfo.Tabelle, Environment.NewLine, value)
            End If
            ' The temporary table is closed only when it was created, and only after its row count
            ' has been read.
            table.Close()
        End If

        Return exceptionMessage
    End Function

    Private Function GetOriginalValue(ByVal row As DataRow, ByVal colName As String) As String
        Dim Value As Object
        ' Rows that were added and never accepted have no Original version, so their current value
        ' serves as the baseline instead.
        If row.HasVersion(DataRowVersion.Original) Then
            Value = row(colName, DataRowVersion.Original)
        Else
            Value = row(colName)
        End If
        If Not Value Is DBNull.Value Then
            Return Value.ToString
        Else
            ' DBNull maps to an empty string, so a null original compared with an empty new value
            ' counts as unchanged.
            Return ""
        End If
    End Function

#End Region


#Region "UpdateTableDataValue"

    ''' <summary>
    ''' Copies fields from the chosen lookup row into EditBoxes of the same dialog that depend on
    ''' the lookup control, then asks each one to refresh.
    ''' </summary>
    Private Sub UpdateTableDataValue(ByVal controlInfo As GcfControlInfo, ByVal valRow As DataRow, ByRef exceptionMessage As String)
        Dim linkCol As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListTable)

        ' The LIKE filter is a substring match, so FieldID=1 also finds controls with FieldID=12;
        ' the loop below re-checks the exact Id.
        Dim ctlInfoList As List(Of IGcfControlInfo) = Gcf.GetControlInfos(String.Format("DialogID={0} AND TYP='{1}' AND Funktion LIKE '*{2}={3}*'", DlgInfo.ID, "EditBox", IGcfControlInfo.ItemNameEnum.FieldID, controlInfo.Id))
        If ctlInfoList.IsNull() Then
            ' The ListTable match is tried only when the FieldID query returns Nothing, not when
            ' it returns an empty list.
            ctlInfoList = Gcf.GetControlInfos(String.Format("DialogID={0} AND TYP='{1}' AND Funktion LIKE '*{2}={3}*'", DlgInfo.ID, "EditBox", IGcfControlInfo.ItemNameEnum.ListTable, linkCol))    ' Neue-Version
        End If
        If ctlInfoList.IsNotNull() Then
            For Each ctlInfo As IGcfControlInfo In ctlInfoList

                Dim noError As Boolean = False
                Dim fldIdStr As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.FieldID)  ' V6
                If fldIdStr.IsNotEmpty Then
                    ' Integer.Parse requires FieldID to be numeric once it is non-empty.
                    If controlInfo.Id = Integer.Parse(fldIdStr) Then
                        noError = True
                    End If
                Else
                    Dim currentLinkCol As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListTable)
                    If linkCol = currentLinkCol Then
                        noError = True
                    End If
                End If

                If noError Then
                    Dim tabCol As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListField)
                    If tabCol.IsNotEmpty Then
                        ' A ListField that names a column absent from the lookup row stops the
                        ' whole update with an error naming the control and the column.
                        If valRow.Table.Columns(tabCol) Is Nothing Then
                            Dim errMsg As String = String.Format(ERR_0028, ctlInfo.Typ.ToString, ctlInfo.Id) & vbCrLf
                            errMsg &= String.Format(ERR_0029, tabCol)
                            Throw New Exception(errMsg)
                        End If
                        SetCurrentValue(ctlInfo.DbSpalte, valRow(tabCol).ToString, exceptionMessage)
                        RaiseEvent RefreshData(ctlInfo.Id)
                    End If
                End If
            Next
        End If
    End Sub

#End Region

#Region "GetHeaderValues"

    ''' <summary>
    ''' Reads up to nCount rows of the main selection; nCount below 1 means all rows. For example,
    ''' with 50 rows and nCount 20, existMore is True and 20 rows are read; with nCount 80,
    ''' existMore is False and nCount becomes 50.
    ''' </summary>
    Public Function GetFirstHeaderValues(ByRef titleColumnName As String, ByRef lfdNrColumnName As String, ByVal nCount As Integer, ByRef existMore As Boolean) As DataTable
        Dim titleExpression As String
        Dim max As Integer
        Dim dt As DataTable

        titleColumnName = "devTitleCol"

        max = DataGis.Table(GetSelectionNameMain()).Rows.Count

        If nCount < 1 Then
            nCount = max
        End If

        If max > nCount Then
            existMore = True
        Else
            existMore = False
            nCount = max
        End If


        dt = DataGis.Table(GetSelectionNameMain()).GetDataTable(0, nCount, DlgInfo.ColList.Select(Function(c) c.Name).ToList())
        If Not DlgInfo.LfdNrUeberschrift Then
            titleExpression = GetHeaderExpression(dt)
            lfdNrColumnName = Nothing
        Else
            lfdNrColumnName = "devLfdNrCol"
            ' Computes a running number from the row id: RowId minus the lowest RowId plus one,
            ' followed by a period. With a lowest RowId of 3, the row with RowId 5 gets 3 and a
            ' period.
            Dim lfdCol As New DataColumn(lfdNrColumnName, GetType(String), String.Format("{0} - Min({1}) + 1 + '.'", DataGis.RowId, DataGis.RowId)) With {.Caption = "LfdNr"}
            dt.Columns.Add(lfdCol)
            titleExpression = "devLfdNrCol + '  ' + " & GetHeaderExpression(dt)
        End If
        ' The title is an expression column, so it is computed by the DataTable from the columns
        ' already present rather than stored.
        dt.Columns.Add(titleColumnName, GetType(String), titleExpression)

        Return dt
    End Function

    Public Function GetHeaderValues(ByRef titleColumnName As String, ByRef lfdNrColumnName As String) As DataTable
        ' Passes 0 so that all rows are returned; the more-rows flag is not needed here.
        Return GetFirstHeaderValues(titleColumnName, lfdNrColumnName, 0, Nothing)

    End Function

    ''' <summary>
    ''' Builds a DataColumn expression for the header text from DlgInfo.Ueberschrift. If that text
    ''' contains a double quote, it is a ;-separated list in which quoted parts are literal
    ''' expressions and other parts are columns. Otherwise every column except the key and
    ''' running-number columns is joined with a bar separator.
    ''' </summary>
    Private Function GetHeaderExpression(ByVal dt As DataTable) As String
        Dim attribut As String
        Dim titleExpression As String = ""
        Dim  operation As String
        attribut = DlgInfo.Ueberschrift
        ' Prüfen der verwendeten Feldoperation (+- oder ;
        ' VB-Ausdruck " oder Spaltenname
        ' Trennzeichen ist " | "

        If attribut.Contains("""") Then
            operation = " + "
            Dim felder As String() = attribut.Split(";"c)
            For Each feld As String In felder
                attribut = feld
                If InStr(attribut, """", CompareMethod.Text) > 0 Then
                    ' ist SQLText und muss so verarbeitet werden
                    titleExpression &= attribut.Replace("""", "'") & " + ' ' + "
                Else
                    ' Plain column parts are wrapped in IsNull so that a null column does not
                    ' blank the whole title.
                    titleExpression &= "IsNull(" & attribut.Replace("""", "'") & ",'') + ' ' + "
                End If
            Next
        Else
            ' wenn es keine KeyColumn und LfdNr - Column gibt
            operation = " + '      |      ' + "
            ' Example: columns A and B give IsNull(A,'') + '      |      ' + IsNull(B,'') once the
            ' trailing separator is trimmed.
            For Each col As DataColumn In dt.Columns
                If col.ColumnName <> DataGis.KeyColName AndAlso col.ColumnName <> "devLfdNrCol" Then
                    titleExpression &= "IsNull(" & col.ColumnName & ",'')" & operation
                End If
            Next
        End If

        If titleExpression.IsNotEmpty Then
            ' TrimEnd removes any trailing characters that occur in operation, not the exact
            ' suffix. For example, ...IsNull(Name,'') + ' ' + becomes ...IsNull(Name,'') + ' ',
            ' stopping at the first character outside that set.
            titleExpression = titleExpression.TrimEnd(operation.ToCharArray())
        Else
            ' When nothing was collected, the first column alone becomes the title.
            titleExpression = dt.Columns(0).ColumnName
        End If
        Return titleExpression
    End Function

#End Region

#Region "GetBrowseBoxValues"

    Public Function GetBrowseBoxValues(ByVal controlInfo As GcfControlInfo) As ArrayList
        Dim tab As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListTable)
        Dim col As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListField)
        ' Both ListTable and ListField must be set; otherwise the values come from the control's
        ' own column in the dialog table.
        If tab = "" OrElse col = "" Then
            tab = DlgInfo.Tabelle
            col = controlInfo.DbSpalte
        End If
        Return DataGis.Table(tab).Column(col).GetValueList()
    End Function
#End Region

#Region "GetDropListValues"

    Public Function GetDropListValues(ByVal controlInfo As GcfControlInfo) As IEnumerable(Of ListBoxItem)
        Dim listid As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListId)
        Dim id As Long
        ' A missing or non-numeric ListId leaves id at 0, and 0 is what gets passed on.
        If listid <> "" AndAlso listid.IsNumeric Then id = CLng(listid)
        Return Gcf.GetListValues(id)
    End Function
#End Region

#Region "GetDropTableInfo"
    ''' <summary>
    ''' Resolves the lookup configuration of a DropTable or StyleBox and throws for any other type.
    ''' </summary>
    Public Function GetDropTableInfo(ByVal controlInfo As IGcfControlInfo) As DropTableInfo
        If controlInfo.Typ <> "DropTable" AndAlso controlInfo.Typ <> "StyleBox" Then Throw New InvalidOperationException(controlInfo.DebugInfo() & ERR_0032)

        Dim info As New DropTableInfo With {
        .MainTabKeyColName = controlInfo.DbSpalte,
            .LinkTabName = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListTable)
            }
        Dim keyCol As String
        Dim colWidth As Integer

        keyCol = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ExtraListField)
        If keyCol <> "" Then
            info.LinkTabKeyColName = keyCol
        Else
            ' Without ExtraListField, the first column of the link table is taken as its key.
            info.LinkTabKeyColName = DataGis.Table(info.LinkTabName).Column(0).Name
        End If
        info.LinkTabColumns = GcfDialogInfo.GetColListFromString(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListFields), ","c)
        info.DropTyp = Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.WidthColumns))
        colWidth = Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ControlWidth))

        If colWidth > 0 Then
            ' The width is given in column units; for example, a SpaltenAbstand of 3 and a
            ' ControlWidth of 40 give a DropWidth of 120.
            info.DropWidth = DlgInfo.SpaltenAbstand * colWidth
        End If

        ' Without ListFields, the second column of the link table is displayed, or the first when
        ' the table has only one column.
        If info.LinkTabColumns.IsNull() Then
            info.LinkTabColumns = New List(Of GcfDialogInfo.Column)
            If DataGis.Table(info.LinkTabName).Columns.Count > 1 Then
                info.LinkTabColumns.Add(New GcfDialogInfo.Column() With {.Name = DataGis.Table(info.LinkTabName).Column(1).Name})
            Else
                info.LinkTabColumns.Add(New GcfDialogInfo.Column() With {.Name = DataGis.Table(info.LinkTabName).Column(0).Name})
            End If
        End If
        info.LinkTabVisibleValue = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListField)

        Return info
    End Function

    ''' <summary>
    ''' Loads the lookup rows for a drop table into a detached DataTable. hasAlreadyInit is set True
    ''' when initialisation had to fall back to loading the whole link table.
    ''' </summary>
    Public Function GetDropTableValues(ByVal drpInfo As DropTableInfo, ByVal dbSpalte As String, ByVal initKartei As Boolean, ByRef hasAlreadyInit As Boolean) As DataTable
        Dim dt As DataTable
        Dim link As LinkInfo

        If drpInfo.LinkTabName = "" Then
            Throw New Exception(String.Format(ERR_0030, "DropTable"))
        Else
            If Not DataGis.Table(drpInfo.LinkTabName).Open() Then
                ' A link table that cannot be opened raises a WarningException naming the table in
                ' upper case.
                Throw New WarningException(String.Format(WRN_0030, drpInfo.LinkTabName.ToUpper(), Environment.NewLine))
            End If
        End If

        Try
            If initKartei Then
                link = New LinkInfo() With {
                    .Verbindung = LinkVerbindung.ueber1Tabelle,
                    .VonTab = GetSelectionNameCurrent(),
                    .VonTabKey = dbSpalte,
                    .NachTab = drpInfo.LinkTabName,
                    .NachTabKey = drpInfo.LinkTabKeyColName
                    }
                ' The linked temporary table is built only when the current column and the link
                ' key share a data type; otherwise the full link table is loaded.
                If DataGis.Table(link.VonTab).Column(link.VonTabKey).DataTyp = DataGis.Table(link.NachTab).Column(link.NachTabKey).DataTyp Then
                    DataGis.CreateTempTable(GetSelectionNameMain(), "tmpDrop", link.ToNewArray())
                Else
                    DataGis.CreateTempTableFromTable(drpInfo.LinkTabName, "tmpDrop", drpInfo.LinkTabName)
                    hasAlreadyInit = True
                End If
            Else
                DataGis.CreateTempTableFromTable(drpInfo.LinkTabName, "tmpDrop", drpInfo.LinkTabName)
            End If

            dt = DataGis.Table("tmpDrop").GetDataTable()
        Finally
            ' tmpDrop is closed even when loading fails; the rows already copied into dt remain
            ' usable.
            DataGis.Table("tmpDrop").Close()
        End Try

        Dim linkTabVisibleValue As String
        If drpInfo.LinkTabVisibleValue <> "" Then
            linkTabVisibleValue = drpInfo.LinkTabVisibleValue
        Else
            If drpInfo.LinkTabColumns.Count > 0 Then
                ' Several display columns are joined into one string expression, so Name and Ort
                ' become Name + ' | ' + Ort.
                linkTabVisibleValue = drpInfo.LinkTabColumns.Select(Function(c) c.Name).ToArray().Join(" + ' | ' + ")
            Else
                linkTabVisibleValue = drpInfo.LinkTabColumns.First().Name
            End If
        End If

        ' Bessere Performance beim Suchen
        Dim vCol As New DataColumn("VALUECOL", GetType(String), linkTabVisibleValue) With {.Caption = DLG_0259}
        dt.Columns.Add(vCol)

        Return dt

    End Function
#End Region

#End Region
End Class
