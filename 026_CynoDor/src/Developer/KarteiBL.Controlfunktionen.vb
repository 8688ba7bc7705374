' Lets a dialog's controls work with the current record, the GIS map and the dialog configuration.
' The Init overloads all delegate to InitBL. The other members rely on shared state: DlgInfo for
' the dialog's table, key column and graphic table; Gcf for dialog, link and style definitions;
' DataGis and ApplicationGis for selections and the map; KarteiDataSet, whose current-selection
' table holds the record in its first row. Value reads and writes go through GetMainDataTable.
' ShowInMap signals an empty selection with an InfoException, and GetDialogInfoException passes
' that type through unwrapped.
Imports CynoDor.Data
Imports CynoDor.Contracts.Developer

Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Extensions
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.IO
Imports CynoDor.Shared
Imports CynoDor.Contracts.Data
Imports System.Text.RegularExpressions
Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis

Namespace Developer
Partial Public Class KarteiBL
    Implements IKarteiBl


#Region "Properties"
    Private _SelectionNameManager As New SelectionManager

    Private _FunctionSelNameManager As New SelectionManager
#End Region

#Region "New"
    ''' <summary>
    ''' Creates the object without a map id, so MapId keeps its default when ShowInMap later passes
    ''' it to ApplicationGis.ShowSelection.
    ''' </summary>
    Public Sub New(vollLizenz As Boolean)
        Me.VollLizenz = vollLizenz
    End Sub

    ''' <summary>
    ''' Stores the map id that ShowInMap uses to pick the map window that shows the selection.
    ''' </summary>
    Public Sub New(mapId As String, vollLizenz As Boolean)
        Me.VollLizenz = vollLizenz
        Me.MapId = mapId
    End Sub
#End Region

#Region "Init..."
    ''' <summary>
    ''' Interface entry point: writes a debug line, then initialises with dialog id 0 and no
    ''' selection table name.
    ''' </summary>
    Public Function Init(cfg As Gcf, gis As IGisMain, dlgLevel As Integer) As Integer Implements IKarteiBl.Init
        ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiBL Init")
        Return InitBL(cfg, gis, dlgLevel, 0L, Nothing)
    End Function

    ''' <summary>
    ''' Same as the public Init, but passes a selection table name through to InitBL.
    ''' </summary>
    Friend Function Init(cfg As Gcf, gis As IGisMain, dlgLevel As Integer, selTableName As String) As Integer
        Return InitBL(cfg, gis, dlgLevel, 0L, selTableName)
    End Function

    ''' <summary>
    ''' Initialises for a given dialog id; cfg is passed ByRef, so a Gcf that InitBL assigns to it
    ''' reaches the caller.
    ''' </summary>
    Friend Function Init(ByRef cfg As Gcf, gis As IGisMain, dlgLevel As Integer, dlgId As Long) As Integer
        Return InitBL(cfg, gis, dlgLevel, dlgId, Nothing)
    End Function
#End Region

    ''' <summary>
    ''' Info and warning exceptions are rebuilt from their message alone and keep their type, so
    ''' callers can still tell them from errors. Any other exception is wrapped with the dialog
    ''' table and key column as a prefix, for example "Fehler im Dialog T (KeyCol: ID=17): message".
    ''' If anything in building that message fails, the outer Catch falls back to a plain wrapper
    ''' around the original.
    ''' </summary>
    Public Function GetDialogInfoException(innerException As System.Exception) As System.Exception Implements IKarteiBl.GetDialogInfoException
        Dim msg As String = ""
        Try
            Dim newException As Exception
            If TypeOf innerException Is InfoException Then
                newException = New InfoException(innerException.Message)
            ElseIf TypeOf innerException Is WarningException Then
                newException = New WarningException(innerException.Message)

            Else
                If Me.DlgInfo IsNot Nothing Then
                    msg = $"Fehler im Dialog {Me.DlgInfo.Tabelle} (KeyCol: {Me.DlgInfo.Schluesselspalte}"
                    Try
                        If Me.MainGis IsNot Nothing Then
                            ' The key value comes from the main selection through a scalar query.
                            ' A failure here is swallowed, so the message is still built, just
                            ' without "=value".
                            Dim selName As String = GetSelectionNameMain()

                            Dim v As String = DataGis.Table(selName).ExecuteScalar($"SELECT {selName}.{Me.DlgInfo.Schluesselspalte} FROM {selName}")
                            msg &= "=" & v
                        End If

                    Catch ex As Exception
                    End Try
                    ' Runs even when the lookup failed, so the bracket is always closed, giving
                    ' e.g. "(KeyCol: ID): ".
                    msg &= "): "

                End If
                msg = msg & innerException.Message
                newException = New Exception(msg, innerException)
            End If
            Return newException
        Catch ex As Exception
            Return New Exception(innerException.Message, innerException)
        End Try
    End Function

#Region "GetDialogBoxLinkInfo..."
    ''' <summary>
    ''' Resolves the link chain for a box control. A positive NachDialogId takes precedence and
    ''' links this dialog's table to that dialog's table. Otherwise a positive LinkInfoId is used.
    ''' Val turns empty or non-numeric text into 0, so with neither set the result is Nothing.
    ''' </summary>
    Public Function GetDialogBoxLinkInfo(ctlInfo As IGcfControlInfo) As ILink.LinkInfo() Implements IKarteiBl.GetDialogBoxLinkInfo

        'Wenn nicht NachLinkInfo
        Dim nachDlgId As Integer = Val(ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.NachDialogId))
        If nachDlgId > 0 Then
            Dim nachDlgInfo As GcfDialogInfo = Gcf.GetDialogInfo(nachDlgId)
            Return Gcf.LinkBL.GetLinkInfos(DlgInfo.Tabelle, nachDlgInfo.Tabelle)
        Else
            'wenn NachLinkInfo
            Dim linkId As Integer = Val(ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkInfoId))
            If linkId > 0 Then
                Return Gcf.LinkBL.GetLinkInfos(linkId, DlgInfo.Tabelle)
            Else
                Return Nothing
            End If
        End If
    End Function
#End Region

#Region "Browse und Suchmuster..."


    ' CYNODOR-1100 kein Where sondern nur den Anteil der Suchmuster wie LIKE 'Abc%'
    Private Function BaseBoxGetWhere(ctlinfo As GcfControlInfo) As String
        Return ctlinfo.Filter
    End Function

    ' CYNODOR-1100 OrderBy Methode aus XFUNKTION ermitteln
    Private Function BaseBoxGetOrderBy(ctlinfo As GcfControlInfo) As String
        ' Builds the ORDER BY text for a browse box, or returns Nothing when no source gives one.
        ' Browse_Sortierung wins over the OrderBy item, which is only read when the Funktion text
        ' mentions OrderBy.
        Dim orderBy As String
        Dim orderByColumn As String = ""

        Dim strOrderBy As String = Nothing
        Dim funktionValue As String = ctlinfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Browse_Sortierung)

        If funktionValue <> "" Then
            ' The direction suffix is cut off by length. "NAME DESC" leaves column "NAME " with
            ' direction DESC, giving " NAME  DESC ". "DESC" does not end in "ASC", so the first
            ' branch cannot claim it.
            If funktionValue.EndsWithIC("ASC") Then
                orderBy = "ASC"
                orderByColumn = funktionValue.Remove(funktionValue.Length - 3)

            ElseIf funktionValue.EndsWithIC("DESC") Then
                orderBy = "DESC"
                orderByColumn = funktionValue.Remove(funktionValue.Length - 4)

            Else
                orderBy = ""
                orderByColumn = funktionValue

            End If

            ' A value that is only a direction, e.g. "ASC", falls back to the first column of the
            ' dialog for the last table in the link chain. If no such dialog is found, the column
            ' stays empty.
            If orderByColumn = "" Then
                Dim nachTabName As String = ""
                Dim linkInfos As ILink.LinkInfo() = GetDialogBoxLinkInfo(ctlinfo)
                If linkInfos IsNot Nothing Then
                    nachTabName = linkInfos(linkInfos.Length - 1).NachTab
                End If

                Dim nachDlgInfo As GcfDialogInfo = Gcf.GetDialogInfo(nachTabName)
                If nachDlgInfo IsNot Nothing Then
                    orderByColumn = nachDlgInfo.ColList(0).Name
                End If

            End If

            strOrderBy = $" {orderByColumn} {orderBy} "

        ElseIf ctlinfo.Funktion.ContainsIC("OrderBy") Then
            funktionValue = ctlinfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.OrderBy)
            If funktionValue <> "" Then
                ' Splits on single spaces. "NAME desc" gives " NAME DESC ". A lone token is a
                ' column unless it is ASC or DESC; in that case it stays as typed, with no column.
                ' Tokens after the second are ignored.
                Dim arr() As String = funktionValue.Split(" "c)
                If arr.Length = 1 Then
                    orderBy = arr(0).Trim
                    If orderBy.IsEqual("ASC", True) = False AndAlso orderBy.IsEqual("DESC", True) = False Then
                        orderByColumn = orderBy.Trim
                        orderBy = ""
                    End If
                Else
                    orderByColumn = arr(0).Trim
                    orderBy = arr(1).Trim.ToUpper
                End If
                strOrderBy = $" {orderByColumn} {orderBy} "
            End If
        End If

        Return strOrderBy
    End Function
#End Region

#Region "ShowInMap..."
    ''' <summary>
    ''' CurrentRecord uses the current selection, or the current graphic selection when the dialog
    ''' has a graphic table. AllRecords uses the main selection. Any other type throws.
    ''' </summary>
    Public Sub ShowInMap(type As ShowInMapType) Implements IKarteiBl.ShowInMap

        Dim selName As String

        Select Case type
            Case ShowInMapType.CurrentRecord
                If DlgInfo.Grafiktabelle = "" Then
                    selName = GetSelectionNameCurrent()
                Else
                    selName = GetSelectionNameCurrentGrafik()
                End If

            Case ShowInMapType.AllRecords
                selName = GetSelectionNameMain()

            Case Else
                Throw New InvalidOperationException(CynoDor.Resources.Resources.ERR_0025)
        End Select

        ' With a graphic table, all records are first joined through the link chain into the
        ' temporary table tmpShowInMap, so the map selection can be built on the graphic table. If
        ' the graphic table is not mappable, the method returns without showing anything.
        If DlgInfo.Grafiktabelle <> "" AndAlso type = ShowInMapType.AllRecords Then
            If DataGis.Table(DlgInfo.Grafiktabelle).Mappable Then
                Try
                    Dim link As ILink.LinkInfo() = Gcf.LinkBL.GetLinkInfos(DlgInfo.Tabelle, DlgInfo.Grafiktabelle)
                    DataGis.CreateTempTable(selName, "tmpShowInMap", link)
                    DataGis.CreateSelectionMiFromTable("tmpShowInMap", DlgInfo.Grafiktabelle)

                Finally
                    ' Closing in Finally keeps tmpShowInMap from staying open when building the
                    ' selection fails.
                    DataGis.Table("tmpShowInMap").Close()
                End Try
            Else
                Exit Sub
            End If
        Else

            If DlgInfo.Grafiktabelle.IsEmpty() Then
                DataGis.CreateSelectionMiFromTable(selName, DlgInfo.Tabelle)
            Else
                DataGis.CreateSelectionMiFromTable(selName, DlgInfo.Grafiktabelle)
            End If

            ' Mappability is checked only after the selection has been created, against the table
            ' behind selName.
            If Not DataGis.Table(SelectionNameManager.GetBaseTableName(selName)).Mappable Then Exit Sub

        End If

        ' An empty selection raises an InfoException rather than an error, so
        ' GetDialogInfoException leaves it unwrapped.
        If DataGis.Selection.RowCount > 0 Then
            ApplicationGis.ShowSelection(MapId, CDbl(DlgInfo.MinZoom))

        Else
            Throw New InfoException(CynoDor.Resources.Resources.WRN_0122)
        End If

    End Sub

    ''' <summary>
    ''' Passes straight to ApplicationGis.ShowPlus, as ShowMinus does to ShowMinus.
    ''' </summary>
    Public Sub ShowPlus() Implements IKarteiBl.ShowPlus

        ApplicationGis.ShowPlus()
    End Sub

    Public Sub ShowMinus() Implements IKarteiBl.ShowMinus
        ApplicationGis.ShowMinus()
    End Sub

#End Region

#Region "GetFontStyle"
    ''' <summary>
    ''' Starts from the system dialog font and window text colour. A named style replaces this only
    ''' if its type is All or matches the requested type. An unknown style name or any other type
    ''' keeps the default.
    ''' </summary>
    Public Function GetFontStyle(controlInfo As GcfControlInfo, type As GcfStyleInfo.DeveloperFontStyleType) As GcfStyleInfo.DeveloperFontStyle
        Dim style As New GcfStyleInfo.DeveloperFontStyle
        style.Font = SystemFonts.DialogFont
        style.ForeColor = SystemColors.WindowText
        If controlInfo.Style <> "" Then
            Dim styleinfo As GcfStyleInfo = Gcf.GetStyleInfo(controlInfo.Style)
            If styleinfo IsNot Nothing Then
                Dim tempStyle As GcfStyleInfo.DeveloperFontStyle = styleinfo.Style
                If tempStyle.Typ = GcfStyleInfo.DeveloperFontStyleType.All Then
                    style = tempStyle
                Else
                    If tempStyle.Typ = type Then
                        style = tempStyle
                    End If
                End If
            End If
        End If
        Return style
    End Function
#End Region

#Region "Get/Set displayed value..."
    ''' <summary>
    ''' Derives the mask from the control's Format text.
    ''' </summary>
    Public Function GetInputMask(ctlInfo As GcfControlInfo) As ControlInputMask
        Return GetInputMask(ctlInfo.Format)
    End Function

    ''' <summary>
    ''' Looks for a {n.d} placeholder with one or two digits before the dot and one after. For
    ''' "{8.2}€", the text after "}" becomes the suffix, and two decimals choose Double, giving
    ''' "{double:-8.2} €". "{5.0}" gives Int32 and "{double:-5.0}". Text before "{" is dropped.
    ''' Without a match the mask is empty and DataType is left unset.
    ''' </summary>
    Public Function GetInputMask(inputString As String) As ControlInputMask
        Dim retVal As New ControlInputMask()
        Dim rgx As New Regex("{[0-9]{1,2}\.[0-9]}")
        If rgx.IsMatch(inputString) Then
            Dim str() As String = inputString.Split("}"c)
            Dim fmt = str(0)
            Dim pre = str(1)
            str = fmt.Split("{"c)
            fmt = str(1)
            str = fmt.Split("."c)
            Dim commaDigits As Integer = CInt(str(1))
            If commaDigits > 0 Then
                retVal.DataType = Type.GetType("System.Double")
            Else
                retVal.DataType = Type.GetType("System.Int32")
            End If


            retVal.InputMask = "{double:-" & fmt & "}"
            If pre.Trim <> "" Then retVal.InputMask &= " " & pre.Trim
        Else
            retVal.InputMask = ""
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Reads the type from the current record's table. DataColumnCollection returns Nothing for an
    ''' unknown name, so the DataType access then fails.
    ''' </summary>
    Friend Function GetColumnType(columnName As String) As Type
        Dim dt As DataTable = GetMainDataTable()
        Return dt.Columns(columnName).DataType

    End Function

    ''' <summary>
    ''' The table in KarteiDataSet named after the current selection. Every value accessor below
    ''' reads and writes its first row only.
    ''' </summary>
    Private Function GetMainDataTable() As DataTable
        Return KarteiDataSet.Tables(GetSelectionNameCurrent)
    End Function

    ''' <summary>
    ''' A NULL column gives "", so callers cannot tell NULL from empty text.
    ''' </summary>
    Private Function GetCurrentValue(columnName As String) As String
        Dim temp As String = ""
        If Not GetMainDataTable.Rows(0).IsNull(columnName) Then
            Dim o As Object = GetMainDataTable.Rows(0)(columnName)
            temp = o.ConvertToString("")
        End If
        Return temp
    End Function

    ''' <summary>
    ''' Joins the comma-separated columns in list order and skips NULLs. This is the reverse of the
    ''' MultiTextBox split in SetCurrentValue: with columns "M1,M2", 254 stored characters in M1 and
    ''' "xyz" in M2 give one 257-character string. Names are not trimmed.
    ''' </summary>
    Private Function GetCurrentMemoValue(ByVal columnNameList As String) As String
        Dim temp As String = ""
        Dim list() As String = columnNameList.Split(","c)
        Dim obj As Object
        For Each s As String In list
            If Not GetMainDataTable.Rows(0).IsNull(s) Then
                obj = GetMainDataTable.Rows(0)(s)
                temp &= obj.ConvertToString("")
            End If
        Next
        Return temp
    End Function

    ''' <summary>
    ''' Any type other than "MultiTextBox" takes the single-column path.
    ''' </summary>
    Private Function SetCurrentValue(columnName As String, ByRef value As String, ByRef exceptionMessage As String) As String
        Return SetCurrentValue(columnName, value, exceptionMessage, "")
    End Function

    ''' <summary>
    ''' Converts the text to each column's type and writes it into the current row only when it
    ''' differs from what is stored. Nothing is written when IsReadOnly is set. The return value is
    ''' the stored value read back afterwards, even after a failure, so callers can redisplay what
    ''' the row really holds.
    ''' </summary>
    Private Function SetCurrentValue(columnNameList As String, ByRef value As String, ByRef exceptionMessage As String, typ As String) As String
        Dim oldValue As String = ""

        Dim isChanged As Boolean
        Dim newValue As Object = Nothing
        Dim columnName As String = Nothing
        Dim currentColumnNameArr() As String = Nothing
        Dim newValueArr() As String
        Dim colCount As Integer
        Dim modified As Boolean = True
        Dim msgException As String = ""

        Try
            If IsReadOnly = False Then

                Dim isValueUnchanged As Boolean
                ' MultiTextBox text is cut into 254-character pieces, one per column. With 3
                ' columns and 600 characters, the pieces are 0-253, 254-507 and 508-599 (92
                ' characters). With 800 characters, the last 38 are dropped, and since 762 < 800
                ' the truncation message is recorded.
                If typ = "MultiTextBox" Then
                    currentColumnNameArr = columnNameList.Split(","c)
                    colCount = currentColumnNameArr.Length
                    ReDim newValueArr(colCount)

                    'Splittet den Inhalt des zu setzenden MultiString in die entsprechenden Spalten auf und checked ob mehr Daten als in die Spalten passen eingegeben wurde
                    Dim tempValue = value
                    Dim maxLength = colCount * 254
                    For i As Integer = 0 To colCount - 1
                        If (i * 254 + 254) < tempValue.Length Then
                            newValueArr(i) = tempValue.Substring(i * 254, 254)
                        ElseIf ((tempValue.Length - 1) - i * 254) >= 0 Then
                            newValueArr(i) = tempValue.Substring(i * 254)
                        Else
                            newValueArr(i) = ""
                        End If
                    Next
                    If maxLength < value.Length Then msgException = "Der Inhalt wurde auf " & maxLength & " Zeichen verkürzt"
                Else
                    ' A single column uses one-element arrays, so the loop below serves both
                    ' cases.
                    ReDim currentColumnNameArr(0)
                    ReDim newValueArr(0)
                    colCount = 1
                    currentColumnNameArr(0) = columnNameList
                    newValueArr(0) = value
                End If
                Dim dt As DataTable = GetMainDataTable()

                isValueUnchanged = False
                For colIndex As Integer = 0 To colCount - 1
                    columnName = currentColumnNameArr(colIndex)
                    ' Any message left in exceptionMessage is added to msgException, so conversion
                    ' problems from every column are collected.
                    newValue = DataTools.ConvertValue(newValueArr(colIndex), columnName, dt, exceptionMessage)
                    msgException += exceptionMessage

                    ' When the stored value is NULL, only a non-empty new value counts as a
                    ' change. A Nothing result also clears modified. An empty string or DBNull
                    ' leaves everything unchanged.
                    If IsDBNull(dt.Rows(0)(columnName)) Then
                        If newValue IsNot Nothing AndAlso newValue.ToString <> "" Then
                            isChanged = True
                            isValueUnchanged = True
                        ElseIf newValue Is Nothing Then
                            modified = False
                        End If
                    Else
                        ' Clearing a filled column sets isChanged but not isValueUnchanged. A
                        ' single column is then written as NULL, but in a MultiTextBox this alone
                        ' does not make the columns be rewritten.
                        If newValue IsNot Nothing AndAlso newValue Is System.DBNull.Value Then
                            isChanged = True
                        Else
                            ' Object.Equals compares values. Any converted value that differs
                            ' from the stored one therefore counts as a change.
                            If Object.Equals(dt.Rows(0)(columnName), newValue) = False Then
                                isChanged = True
                                ' isValueUnchanged is set True when a column differs, here or above
                                ' for a filled NULL column. If none differs, modified is reset below
                                ' and the MultiTextBox columns are not written.
                                isValueUnchanged = True
                            End If
                        End If
                    End If
                    ' Keeps the converted text, so the write below stores each piece in its
                    ' converted form.
                    If typ = "MultiTextBox" Then newValueArr(colIndex) = newValue.ToString
                Next

                'Gesamter Wert des Memofeldes ist idente mit der Edit-Maske, damit wird "modified" zurueckgesetzt
                If isValueUnchanged = False Then modified = False

                'Alter Wert weicht ab und neuer Wert ist nicht leer, somit Veraenderung
                If isChanged = True Then
                    ' MultiTextBox columns are written together, and only when modified survived
                    ' the checks above. The single-column branch writes the last converted value
                    ' to the only column.
                    If typ = "MultiTextBox" Then
                        If modified Then
                            For colIndex As Integer = 0 To colCount - 1
                                columnName = currentColumnNameArr(colIndex)
                                Dim memovalue = newValueArr(colIndex)
                                dt.Rows(0)(columnName) = memovalue
                            Next
                        End If
                    Else
                        If isChanged = True Then
                            dt.Rows(0)(columnName) = newValue
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The message names the column being processed when the exception occurred. For
            ' MultiTextBox it is also collected, and the Finally block then replaces it with the
            ' prefixed list.
            exceptionMessage = columnName & ": " & ex.Message
            msgException += exceptionMessage
        Finally
            ' Runs on every path, including read-only and failures. For MultiTextBox, the
            ' read-back joins all columns as GetCurrentMemoValue does, with NULL read as "".
            If typ = "MultiTextBox" Then


                oldValue = ""
                If msgException.Trim.Length > 0 Then
                    ' The prefix is added only when at least one message was collected, so an
                    ' empty exceptionMessage means the update had no problems.
                    exceptionMessage = "Memofeld: " & msgException
                End If
                For Each Str As String In columnNameList.Split(","c)
                    columnName = Str
                    oldValue &= GetCurrentValue(columnName)
                Next

            Else

                ' For a single column, exceptionMessage keeps whatever ConvertValue or the catch
                ' left, without the "Memofeld: " prefix.
                oldValue = GetCurrentValue(columnNameList)
            End If
        End Try

        Return oldValue

    End Function
#End Region


End Class
End Namespace
