' Loads a MapInfo workspace script into the running GIS application and, when the script fails as
' a whole, replays it block by block while repairing known errors. RunWorkspace closes all windows
' and executes the whole script. On any exception, RunRepairWorkspace splits the script into map,
' layer and window commands and sends each through RunRepairWorkspaceCommand. That method retries
' a failing command after recreating a missing table, replacing an unknown column with col1 or
' dropping a read-only layer command. Each repair of a missing table or unknown column is recorded
' in ErrorList, which RunWorkspace clears at the start of each call; ErrorMessage turns those
' entries into a German report that RunWorkspace shows before removing empty group layers.
Imports System.Text
Imports System.Text.RegularExpressions

Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.Tools
Imports System.ComponentModel
Imports System.Xml.Linq

Public Class WorkspaceLoader


#Region "Exception"

    ''' <summary>
    ''' Wraps an exception raised by a MapInfo command and sets its code at construction from the
    ''' text of the innermost exception, so callers can switch on ErrorCode instead of matching
    ''' messages; English and German messages are both recognised.
    ''' </summary>
    Private Class WorkspaceLoaderException
        Inherits Exception

        Public Enum ErrorCodeEnum
            Unknown = 0
            VariableOrFieldNotDefined = 1
            LayerIsReadOnlyAndCannotBeEdited = 963
            TableNotOpened = 311
        End Enum

        Public Property ErrorCode As ErrorCodeEnum


        Public Sub New()
            SetErrorCode()
        End Sub

        ''' <summary>
        ''' The wrapped exception's message is copied into this one, while the code is still derived
        ''' from the innermost exception in the chain.
        ''' </summary>
        Public Sub New(innerException As Exception)
            MyBase.New(innerException.Message, innerException)
            SetErrorCode()
        End Sub

        Private _firstException As Exception

        ''' <summary>
        ''' Walks InnerException links to the deepest exception on first access and caches it, since
        ''' that one carries the MapInfo error text however many wrappers surround it.
        ''' </summary>
        Public ReadOnly Property FirstException As Exception
            Get
                If _firstException Is Nothing Then
                    _firstException = GetInnerException(Me)

                End If

                Return _firstException
            End Get
        End Property

        Private _firstExceptionMessage As String
        Public ReadOnly Property FirstExceptionMessage As String
            Get
                If _firstExceptionMessage Is Nothing Then _firstExceptionMessage = FirstException.Message
                Return _firstExceptionMessage
            End Get
        End Property

        ''' <summary>
        ''' Matching ignores case. Table-not-open and unknown-variable messages are recognised by a
        ''' fragment, so they can embed a table or column name, while the read-only message must
        ''' match whole after trimming. Example: "Table Roads is not open." contains "is not open."
        ''' and becomes TableNotOpened; anything unmatched becomes Unknown.
        ''' </summary>
        Private Sub SetErrorCode()
            If FirstExceptionMessage.ContainsIC("ist nicht geöffnet.") OrElse FirstExceptionMessage.ContainsIC("is not open.") Then
                ErrorCode = ErrorCodeEnum.TableNotOpened
            ElseIf FirstExceptionMessage.StartsWithIC("variable oder feld ") OrElse FirstExceptionMessage.StartsWithIC("variable or field ") Then
                ErrorCode = ErrorCodeEnum.VariableOrFieldNotDefined
            Else
                Select Case FirstExceptionMessage.Trim.ToLower()
                    Case "layer is read-only and cannot be edited.", "der layer ist schreibgeschützt und kann nicht bearbeitet werden."
                        ErrorCode = ErrorCodeEnum.LayerIsReadOnlyAndCannotBeEdited
                    Case Else
                        ErrorCode = ErrorCodeEnum.Unknown
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Recursion stops at the first exception whose InnerException is Nothing; for an exception
        ''' without an inner one it returns that exception itself.
        ''' </summary>
        Private Function GetInnerException(ex As Exception) As Exception

            If ex.InnerException IsNot Nothing Then
                Return GetInnerException(ex.InnerException)
            Else
                Return ex
            End If
        End Function
    End Class

    ''' <summary>
    ''' One recorded repair: Message is the line listed in the report details, and TableName is the
    ''' table that SetErrorMessage closes for missing-table entries.
    ''' </summary>
    Private Class WorkspaceLoaderError

        Public Sub New(message As String, errCode As WorkspaceLoaderException.ErrorCodeEnum)
            Me.Message = message
            ErrorCode = errCode
        End Sub

        Public Property ErrorCode As WorkspaceLoaderException.ErrorCodeEnum
        Public Property Message As String
        Public Property TableName As String
    End Class

#End Region


    Public Structure ErrorMeassage
        Public Description As String
        Public Details As List(Of String)
        Public Footer As String
    End Structure

    ''' <summary>
    ''' Stays at its default, with Description Nothing, until errors are recorded; RunWorkspace
    ''' tests that field before showing a dialog.
    ''' </summary>
    Private _errorMessage As New ErrorMeassage

    ''' <summary>
    ''' TryCast leaves AppGis as Nothing when the GIS application is not the MapInfo one; every
    ''' later command goes through AppGis.
    ''' </summary>
    Public Sub New(mainGis As IGisMain)
        _AppGis = TryCast(mainGis.GisApplication, Gis.MapInfo.Application)
        _MiDataGis = mainGis.GisData.ToMiDataGis
    End Sub

    Private _AppGis As CynoDor.Gis.MapInfo.Application
    Private ReadOnly Property AppGis As Gis.MapInfo.Application
        Get
            Return _AppGis
        End Get
    End Property

    Private _MiDataGis As CynoDor.Gis.MapInfo.Data
    Private ReadOnly Property MiDataGis As Gis.MapInfo.Data
        Get
            Return _MiDataGis
        End Get
    End Property

    Private _errorList As List(Of WorkspaceLoaderError)

    ''' <summary>
    ''' Creating the list also resets the stored message, so setting the property to Nothing clears
    ''' both the errors and the report of a previous run on the next access.
    ''' </summary>
    Private Property ErrorList As List(Of WorkspaceLoaderError)
        Get
            If _errorList Is Nothing Then
                _errorList = New List(Of WorkspaceLoaderError)
                ErrorMessage = New ErrorMeassage()
            End If
            Return _errorList
        End Get
        Set(value As List(Of WorkspaceLoaderError))
            _errorList = value
        End Set
    End Property

    ''' <summary>
    ''' While errors exist, every read rebuilds the report from ErrorList through SetErrorMessage,
    ''' which also closes the tables of missing-table entries again; with no errors the stored value
    ''' is returned unchanged.
    ''' </summary>
    Public Property ErrorMessage As ErrorMeassage
        Get
            If ErrorList.Count > 0 Then
                _errorMessage = New ErrorMeassage()
                SetErrorMessage()
            End If
            Return _errorMessage
        End Get
        Private Set(value As ErrorMeassage)
            _errorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Builds two German sections, missing tables first and then wrongly defined columns, each with
    ''' a heading, a blank line, one " - " line per entry and a trailing blank line. Description
    ''' gets one count sentence per non-empty section, joined by a line break and ending with one.
    ''' Example: two missing tables and one bad column give two sentences, with counts 2 and 1.
    ''' </summary>
    Private Sub SetErrorMessage()

        Dim details As New List(Of String)
        Dim IsErrorTableNotOpened = False
        Dim IsErrorVariableOrFieldNotDefined = False

        Dim errorTableNotOpened = From err In ErrorList Where err.ErrorCode = WorkspaceLoaderException.ErrorCodeEnum.TableNotOpened Select err

        If errorTableNotOpened.Count > 0 Then
            IsErrorTableNotOpened = True

            details.Add("Die folgenden Tabellen konnten nicht gefunden werden:")
            details.Add("")

            For Each e In errorTableNotOpened
                details.Add($" - {e.Message}")
                MiDataGis.Table(e.TableName).Close()
            Next
            details.Add("")
        End If

        Dim errorVariableOrFieldNotDefined = From err In ErrorList Where err.ErrorCode = WorkspaceLoaderException.ErrorCodeEnum.VariableOrFieldNotDefined Select err

        If errorVariableOrFieldNotDefined.Count > 0 Then
            IsErrorVariableOrFieldNotDefined = True

            details.Add("Bei folgenden Tabellen waren Spalten nicht korrekt definiert:")
            details.Add("")

            For Each e In errorVariableOrFieldNotDefined
                details.Add($" - {e.Message}")
            Next
            details.Add("")
        End If

        Dim desc = ""
        If IsErrorTableNotOpened Then

            desc += $"{errorTableNotOpened.Count} Tabellen wurden nicht gefunden."


        End If

        If IsErrorVariableOrFieldNotDefined Then
            If desc <> "" Then desc += Environment.NewLine

            If errorVariableOrFieldNotDefined.Count > 0 Then
                desc += $"Bei {errorVariableOrFieldNotDefined.Count} Tabellen waren Spalten nicht korrekt definiert."

            End If
        End If

        If desc <> "" Then desc += Environment.NewLine

        _errorMessage.Description = desc
        _errorMessage.Details = details
        _errorMessage.Footer = "Die Änderungen wurden nicht automatisch gespeichert."
    End Sub

    ''' <summary>
    ''' Returns True when the whole script runs in one call, otherwise the result of the repair
    ''' pass. The dialog and the removal of empty group layers happen only when a repair recorded an
    ''' error.
    ''' </summary>
    Public Function RunWorkspace(workspace As String) As Boolean

        ErrorList = Nothing

        Dim result As Boolean

        Try
            CloseAllWindow()
            AppGis.Execute(workspace, True)
            result = True
        Catch ex As Exception
            ' Any failure, not only a MapInfo error, leads to the block-wise replay, which closes
            ' the windows opened by the failed attempt again.
            result = RunRepairWorkspace(workspace)
        End Try

        If String.IsNullOrEmpty(ErrorMessage.Description) = False Then
            Client.Helper.ShowMessageDetails("",
                                      ErrorMessage.Description,
                                      ErrorMessage.Details,
                                      ErrorMessage.Footer)

            RemoveEmptyGroups()
        End If

        Return result
    End Function

    ''' <summary>
    ''' Writes the script to a fixed temp file and reads it back line by line, cutting it into
    ''' blocks that start at a MAP FROM or SET line and end before the next line starting with SET.
    ''' The return value is the result of the last block sent to RunRepairWorkspaceCommand, or False
    ''' if no block was sent.
    ''' </summary>
    Private Function RunRepairWorkspace(workspace As String) As Boolean
        Dim tmpWorkspacefilename = System.IO.Path.Combine(Globals.Info.TempPath, "tmpMapWindow.wor")

        Dim result = False

        ' The temp file name is fixed, so each run deletes and overwrites the previous copy.
        InOut.DeleteFile(tmpWorkspacefilename)

        System.IO.File.WriteAllText(tmpWorkspacefilename, workspace)

        CloseAllWindow()


        Using stream = New System.IO.StreamReader(tmpWorkspacefilename)
            Dim cmd As String

            Dim line As String = stream.ReadLine
            ' Inner loops stop on a SET line without consuming it, so the outer loop sees that
            ' line next and opens a new block with it; only the final branch reads past lines it
            ' ignores.
            Do While Not line Is Nothing
                line = line.Trim

                If line.StartsWithIC("MAP FROM") Then
                    Dim sb As New StringBuilder()

                    ' The MAP FROM line itself is the first line collected; blank lines are
                    ' dropped.
                    Do While Not line Is Nothing AndAlso Not line.StartsWithIC("SET ")
                        line = line.Trim
                        If Not String.IsNullOrEmpty(line) Then sb.AppendLine(line)
                        line = stream.ReadLine
                    Loop

                    cmd = sb.ToString
                    result = RunRepairWorkspaceCommand(cmd)
                ElseIf line.StartsWithIC("SET MAP") Then
                    Dim sb As New StringBuilder()
                    line = line.Trim
                    sb.AppendLine(line)

                    line = stream.ReadLine
                    ' Skips blank lines after SET MAP; if the file ends here, line becomes an
                    ' empty string so the checks below still work and the else branch sends the
                    ' SET MAP line alone.
                    Do While Not line Is Nothing AndAlso String.IsNullOrEmpty(line.Trim)
                        line = stream.ReadLine
                        If line.IsNull Then
                            line = ""
                            Exit Do
                        End If

                        line = line.Trim
                    Loop

                    ' Each layer is sent as its own command, "Set Map " followed by the Layer line
                    ' and its option lines, so one failing layer can be repaired or dropped
                    ' without losing the others. The SET MAP line read above is not part of these
                    ' commands. A GROUPLAYER line also ends a block and then opens the next
                    ' command the same way.
                    If line.StartsWithIC("LAYER ") Then

                        Do While Not line Is Nothing AndAlso Not line.StartsWithIC("SET ")
                            sb = New StringBuilder()
                            sb.AppendLine("Set Map ")
                            line = line.Trim
                            sb.AppendLine(line)
                            line = stream.ReadLine
                            ' The null-conditional keeps line as Nothing at end of file, so the
                            ' loop conditions end the block.
                            line = line?.Trim

                            Do While Not line Is Nothing AndAlso Not line.StartsWithIC("SET ") AndAlso Not line.StartsWithIC("LAYER ") AndAlso Not line.StartsWithIC("GROUPLAYER ")
                                line = line.Trim
                                If Not String.IsNullOrEmpty(line) Then sb.AppendLine(line)
                                line = stream.ReadLine
                            Loop

                            cmd = sb.ToString
                            result = RunRepairWorkspaceCommand(cmd)
                        Loop
                    Else
                        ' SET MAP without layer lines is sent as one command with all following
                        ' lines up to the next SET line.
                        Do While Not line Is Nothing AndAlso Not line.StartsWithIC("SET ")
                            line = line.Trim
                            If Not String.IsNullOrEmpty(line) Then sb.AppendLine(line)
                            line = stream.ReadLine
                        Loop

                        cmd = sb.ToString
                        result = RunRepairWorkspaceCommand(cmd)
                    End If
                ElseIf line.StartsWithIC("SET") Then
                    Dim sb As New StringBuilder()

                    Dim type = String.Empty
                    Dim modus = String.Empty
                    ' Tokens come from the upper-cased line split on single spaces. Example: "Set
                    ' Window 12345 Max" gives type WINDOW and modus 12345; "Set CoordSys Layout
                    ' Units cm" gives COORDSYS and LAYOUT. A SET line with only two tokens leaves
                    ' type empty, so its block is skipped.
                    Dim section = line.ToUpper.Split(" "c)

                    If section.Count > 2 Then type = section(1)
                    If section.Count > 3 Then modus = section(2)

                    line = line.Trim
                    If Not String.IsNullOrEmpty(line) Then sb.AppendLine(line)

                    line = stream.ReadLine
                    Do While Not line Is Nothing AndAlso Not line.StartsWithIC("SET ")
                        line = line.Trim
                        If Not String.IsNullOrEmpty(line) Then sb.AppendLine(line)
                        line = stream.ReadLine
                    Loop
                    ' Only window settings, the layout ruler and the layout coordinate system are
                    ' replayed from SET blocks; any other SET block is read and discarded.
                    If type = "WINDOW" Or (type = "LAYOUT" And modus = "RULER") Or (type = "COORDSYS" And modus = "LAYOUT") Then
                        cmd = sb.ToString
                        result = RunRepairWorkspaceCommand(cmd)
                    End If
                Else
                    ' Lines outside a block, such as those before the first MAP FROM, are skipped
                    ' and not executed.
                    line = stream.ReadLine
                End If
            Loop
        End Using


        Return result
    End Function

    ''' <summary>
    ''' Starts the retry chain at attempt zero. The command is passed by reference so the caller
    ''' sees the repaired text, such as an unknown column replaced or the text cleared for a
    ''' read-only layer.
    ''' </summary>
    Public Function RunRepairWorkspaceCommand(ByRef workspaceCommand As String) As Boolean
        Return RunRepairWorkspaceCommand(workspaceCommand, 0)
    End Function

    ''' <summary>
    ''' Runs the command and, on a classified error, repairs it and calls itself with the next
    ''' counter. At most ten executions take place, for counters 0 to 9; the call with counter 10
    ''' returns False. An empty command counts as success without running, which is how a dropped
    ''' read-only layer command ends. Unknown or a failed repair returns False.
    ''' </summary>
    Public Function RunRepairWorkspaceCommand(ByRef workspaceCommand As String, counter As Integer) As Boolean

        If counter >= 10 Then
            Return False
        End If

        Try
            If String.IsNullOrEmpty(workspaceCommand) = False Then
                Execute(workspaceCommand)
            End If
            Return True
        Catch ce As WorkspaceLoaderException

            Select Case ce.ErrorCode
                ' For a missing table the text is unchanged and the retry relies on the table the
                ' repair opened under that name; for a read-only layer the text is now empty.
                Case WorkspaceLoaderException.ErrorCodeEnum.TableNotOpened, WorkspaceLoaderException.ErrorCodeEnum.LayerIsReadOnlyAndCannotBeEdited
                    If RunRepairWorkspaceCommand(workspaceCommand, ce) = True Then

                        Return RunRepairWorkspaceCommand(workspaceCommand, counter + 1)
                    End If
                Case WorkspaceLoaderException.ErrorCodeEnum.VariableOrFieldNotDefined
                    If RunRepairWorkspaceCommand(workspaceCommand, ce) = True Then
                        Return RunRepairWorkspaceCommand(workspaceCommand, counter + 1)
                    End If
                Case Else

                    Return False
            End Select
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Every exception from the MapInfo call is wrapped in WorkspaceLoaderException, so
    ''' RunRepairWorkspaceCommand catches one type and switches on its code.
    ''' </summary>
    Private Sub Execute(cmd As String)
        Try
            If String.IsNullOrEmpty(cmd) = False Then
                AppGis.Execute(cmd, True)
            End If
        Catch ex As Exception

            Throw New WorkspaceLoaderException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the GIS state or the command text so a retry can pass, records missing tables and
    ''' reset columns in ErrorList, and returns True when a retry is worth trying; False ends the
    ''' retries.
    ''' </summary>
    Private Function RunRepairWorkspaceCommand(ByRef workspaceCommand As String, ex As WorkspaceLoaderException) As Boolean
        Select Case ex.ErrorCode
            Case WorkspaceLoaderException.ErrorCodeEnum.TableNotOpened

                ' The table name is the second word of the message. Example: "Table Roads is not
                ' open." splits into Table, Roads, is, not, open. and gives Roads.
                Dim tableName = ex.FirstExceptionMessage.Split(" "c)(1)
                ErrorList.Add(New WorkspaceLoaderError(tableName, ex.ErrorCode) With
                              {.TableName = tableName})

                ' Column definitions come from the stored restore table; without one nothing is
                ' created and False ends the retries for this command.
                Using repo = Globals.Info.ProjektManagementDataStoreBL
                    Dim t = repo.GetRestoreTable(tableName)
                    ' GetTempFileName creates an empty file in the temp folder. Only its base
                    ' name is used here, so the file is deleted at once.
                    Dim tmpTempFile = IO.Path.GetTempFileName
                    Dim tmpTableName = System.IO.Path.GetFileNameWithoutExtension(tmpTempFile)
                    IO.File.Delete(tmpTempFile)
                    If t IsNot Nothing Then
                        Dim doc = System.Xml.Linq.XDocument.Parse(t.ColumnInfo)

                        ' With column definitions the table is rebuilt with those columns; without
                        ' any, a native table with a single ID column is created instead. Either
                        ' way a map is created for the missing name.
                        If doc.Descendants(XName.Get("Column")).Count() > 0 Then
                            Dim tmpFilename As String = System.IO.Path.Combine(Globals.Info.TempPath, $"{tableName}.tab")
                            CreateMapFrom(colInfo:=doc, tmpTableName:=tmpTableName, tmpfilename:=tmpFilename, tablename:=tableName)
                        Else
                            CreateDefaultTabfile(tableName, tmpTableName)
                        End If

                        Return True
                    End If
                End Using

            Case WorkspaceLoaderException.ErrorCodeEnum.VariableOrFieldNotDefined

                ' The column name is the fourth word. Example: "Variable or field Width not
                ' defined." gives Width; the German message keeps the same word position.
                Dim invalidColumnName = ex.FirstExceptionMessage.Split(" "c)(3)

                Dim errorColumnNr = -1
                ' Reads the layer number from a per-layer command built by RunRepairWorkspace.
                ' Example: "Set Map " + NewLine + "Layer 2" + NewLine + ... splits on spaces into
                ' Set, Map, NewLine+Layer, 2+NewLine+...; cutting at the first line-break
                ' character leaves 2. When that token is not a number, TryParse sets the value to
                ' 0 and the fallback below runs.
                Int32.TryParse(workspaceCommand.Split(" "c)(3).Split(Environment.NewLine.ToCharArray())(0), errorColumnNr)

                If errorColumnNr > 0 Then
                    AppGis.CurrentMapAlias = Nothing
                    ' The number is reduced by one before indexing, so Layer 2 reads Layer(1).
                    Dim errorTableName = AppGis.CurrentMap.Layer(errorColumnNr - 1).Name

                    Dim message As String = $"Die Spalte {invalidColumnName.Highlight} wurde in der Tabelle {errorTableName.Highlight} nicht gefunden und auf die erste Spalte zurückgesetzt."

                    ' Every occurrence of the whole name preceded by a space is replaced, and the
                    ' retried command then uses col1 in its place.
                    workspaceCommand = Regex.Replace(workspaceCommand, " " & Regex.Escape(invalidColumnName) & "(?!\w)", " col1")
                    ErrorList.Add(New WorkspaceLoaderError(message, ex.ErrorCode) With
                                  {.TableName = errorTableName})

                    Return True
                End If

                Try
                    ' Fallback for commands without a layer number: the fourth space-separated
                    ' token, with quotes removed and cut at the first line break, is reported as
                    ' the table name. An exception here, such as a command with fewer than four
                    ' tokens, is ignored and the method returns False.
                    Dim errorTableName2 = workspaceCommand.Split(" "c)(3).Replace("""", "").Split(Environment.NewLine.ToCharArray())(0)
                    If Not String.IsNullOrEmpty(errorTableName2) Then
                        Dim message As String = $"Die Spalte {invalidColumnName.Highlight} wurde in der Tabelle {errorTableName2.Highlight} nicht gefunden und auf die erste Spalte zurückgesetzt."

                        workspaceCommand = Regex.Replace(workspaceCommand, " " & Regex.Escape(invalidColumnName) & "(?!\w)", " col1")
                        ErrorList.Add(New WorkspaceLoaderError(message, ex.ErrorCode) With
                                      {.TableName = errorTableName2})

                        Return True
                    End If
                Catch exin As Exception

                End Try


            Case WorkspaceLoaderException.ErrorCodeEnum.LayerIsReadOnlyAndCannotBeEdited
                ' Clearing the command makes the retry succeed without running anything, so this
                ' layer is left out; no entry is added to ErrorList for it.
                workspaceCommand = String.Empty
                Return True

            Case WorkspaceLoaderException.ErrorCodeEnum.Unknown
        End Select

        Return False
    End Function

    ''' <summary>
    ''' For each map window, removes group layers that hold no layers through a Remove Map Window
    ''' command built from that window's map id and the quoted group name. An exception is written
    ''' to the protocol and ends the pass over the remaining windows.
    ''' </summary>
    Private Sub RemoveEmptyGroups()
        Dim count = AppGis.Windows.Count

        If count > 0 Then
            Try
                AppGis.Window(-1)
                For i As Integer = 0 To count - 1
                    ''Mapwindow
                    If AppGis.Window(i).Typ = IGisApplication.IWindow.WindowTyp.MapWindow Then

                        Dim groupLayerNames = AppGis.Map(AppGis.MiEval(AppGis.Window(i).Id, True)).GroupLayers.Names
                        For Each name In groupLayerNames
                            If AppGis.Map(AppGis.MiEval(AppGis.Window(i).Id, True)).GroupLayer(name).Layers.Count <= 0 Then
                                Dim cmd = $"Remove Map Window {CInt(AppGis.MiEval(AppGis.Window(i).Id, True))} GroupLayer {AppGis.HandleQuotes(name)}"
                                AppGis.Execute(cmd, True)
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                Fehler.Protocol.Write(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Creates a native table with one ID Char(30) column under the temp name but in a file named
    ''' after the missing table, then continues through CreateMapFrom.
    ''' </summary>
    Private Sub CreateDefaultTabfile(tableName As String, tmpTableName As String)
        Dim tmpFilename As String = System.IO.Path.Combine(Globals.Info.TempPath, $"{tableName}.tab")

        Dim initCmd = $"Create Table {tmpTableName} (ID Char(30)) FILE ""{tmpFilename}"" TYPE NATIVE"

        CreateMapFrom(miCmd:=initCmd,
                      tmpTableName:=tmpTableName,
                      tmpfilename:=tmpFilename,
                      tablename:=tableName)
    End Sub

    ''' <summary>
    ''' Runs the create command, closes the table opened under the temp name, reopens the same file
    ''' by its path and creates a map for the missing table name, which is also the file's base
    ''' name.
    ''' </summary>
    Private Sub CreateMapFrom(miCmd As String, tmpTableName As String, tmpfilename As String, tablename As String)
        AppGis.Execute(miCmd, True)
        If tmpTableName.IsNullOrEmpty = False Then AppGis.Execute($"Close Table ""{tmpTableName}""", True)
        AppGis.Execute($"Open Table ""{tmpfilename}""", True)
        AppGis.Execute($"Create Map For {tablename}", True)
    End Sub

    ''' <summary>
    ''' The table is added under the missing name from the column definitions, and a map is created
    ''' for it.
    ''' </summary>
    Private Sub CreateMapFrom(colInfo As XDocument, tmpTableName As String, tmpfilename As String, tablename As String)
        AddTable(colInfo, tablename)

        AppGis.Execute($"Create Map For {tablename}", True)
    End Sub

    ''' <summary>
    ''' Each Column element needs Name, DataType and DataTypeLength children, since First throws
    ''' when one is absent. The table takes the name passed in, which callers set to the missing
    ''' table's name.
    ''' </summary>
    Private Sub AddTable(colInfo As XDocument, tmpTableName As String)
        Dim dataTable = New DataTable(tmpTableName)

        For Each node As XElement In colInfo.Descendants(XName.Get("Column"))
            Dim name = node.Descendants(XName.Get("Name")).First.Value
            Dim type = node.Descendants(XName.Get("DataType")).First.Value
            Dim typeLength = node.Descendants(XName.Get("DataTypeLength")).First.Value

            Dim column = New Column With {.DataType = type, .Name = name, .DataTypeLength = typeLength.ConvertTo(Of Integer)(0)}
            dataTable.Columns.Add(column.ToDataColumn)
        Next

        MiDataGis.AddTable(dataTable, Nothing)
    End Sub

    ''' <summary>
    ''' Closes window 0 over and over, reading the window count again after each close, until no
    ''' window is left.
    ''' </summary>
    Private Sub CloseAllWindow()
        Dim countWindows As Integer = AppGis.Windows.Count
        Do While countWindows > 0
            AppGis.Window(-1)
            AppGis.Window(0).Close()
            countWindows = AppGis.Windows.Count
        Loop
    End Sub
End Class
