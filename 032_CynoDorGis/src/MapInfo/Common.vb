Option Explicit On
Option Strict On

Imports CynoDor.Interop.MI17
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Contracts
Imports CynoDor.Shared.Error
Imports CynoDor.Resources.Resources


Namespace MapInfo

    ''' <summary>
    ''' Stellt allgemeine Methoden für das Arbeiten mit AM Pro und MI zur Verfügung
    ''' </summary>
    Public Class Common
        Implements IGisCommon
        ' IGisCommon (016) holds HandleQuotes and IsInitialized; the other members were written against a contract
        ' version that is not in the repo and stand as plain members. The COM types come from CynoDor.Interop.MI17,
        ' the interop the rest of the layer (Application, Data) uses.

        ''' <summary>
        ''' Shared, so every instance uses one connection. Init only searches while it is Nothing,
        ''' so the first instance that connects fixes it for all later ones.
        ''' </summary>
        Private Shared _Mi As MapInfoApplication
        Private Shared Property Mi As MapInfoApplication
            Get
                Return _Mi
            End Get
            Set
                _Mi = Value
            End Set
        End Property

        Public Const SelectionName = "Selection"

        Friend Const CmdSelInfo = "SelectionInfo({0})"
        Friend Const CmdTabInfo = "TableInfo({0}, {1})"
        Friend Const CmdMapperInfo = "MapperInfo({0}, {1})"
        Friend Const TblTmpScalar = "TmpScalar"

        Private Const MapinfoPro = "MapInfo.Application"
        Private Const MapinfoRuntime = "MapInfo.Runtime"

        ''' <summary>
        ''' The versioned search tries every 50 in this range: 1900, 1950 … 2200 in a 64-bit
        ''' process, 1150, 1200 … 1500 in a 32-bit one.
        ''' </summary>
        Private Shared ReadOnly MinMiVersion As Integer = If(Environment.Is64BitProcess, 1900, 1150)
        Private Shared ReadOnly MaxMiVersion As Integer = If(Environment.Is64BitProcess, 2200, 1500)

        Private _runningApplications As List(Of String)

        Public Sub New()

            Init()

        End Sub

        ''' <summary>
        ''' In-process MapInfo Pro (031). MapInfo Pro serves its automation object, one running program with miPro: the
        ''' link is that object (tables, fields and rows need its MIMapGen). Where none is served, MapBasic goes through
        ''' the .NET API of miPro; without a session (Nothing) the link is found as New() finds it.
        ''' </summary>
        Public Sub New(miPro As Global.MapInfo.Types.IMapInfoPro)
            Try
                Mi = GetMapInfoObject(MapinfoPro)
            Catch ex As Exception
                If miPro Is Nothing Then Init() Else Mi = New MiProApplication(miPro)
            End Try
        End Sub

        Public Property IsInitialized As Boolean Implements IGisCommon.IsInitialized
        Public ReadOnly Property ApplicationPath As String
            Get
                Return IO.Path.GetDirectoryName(Mi.FullName)
            End Get
        End Property

        ''' <summary>
        ''' Examples of the built ProgID. In 64-bit, no version gives "MapInfo.Application.x64" and
        ''' version 1950 gives "MapInfo.Applicationx64.1950". In 32-bit, 1150 gives
        ''' "MapInfo.Application.1150". GetObject with an empty path attaches to an already running
        ''' instance; it does not start one.
        ''' </summary>
        Private Shared Function GetMapInfoObject(progId As String, Optional miVersion As Integer? = Nothing) As MapInfoApplication

            Dim mex64 As String = If(Environment.Is64BitProcess, If(miVersion.HasValue, "x64", ".x64"), "")
            ' Mono's VB runtime has no running object table (GetObject fails there); its CreateObject finds the class by ProgId.
            Dim fullProgId As String = $"{progId}{mex64}{If(miVersion.HasValue, $".{miVersion}", "")}"
            Return CType(If(Type.GetType("Mono.Runtime") Is Nothing, GetObject(Nothing, fullProgId), CreateObject(fullProgId)), MapInfoApplication)

        End Function

        ''' <summary>
        ''' Search order: generic Pro, versioned Pro, generic Runtime, versioned Runtime. Each step
        ''' runs only while nothing is found yet. If all of them fail, ERR_0064 is thrown.
        ''' </summary>
        Private Sub Init()
            If Mi Is Nothing Then
                Try
                    Mi = GetMapInfoObject(MapinfoPro)
                Catch ex As Exception
                    Globals.Info.Debug.Write(New WarningException("Info: MapInfo Pro kann nicht automatisch ermittelt werden.", 0), Nothing)
                End Try

                If Mi Is Nothing Then
                    ' Die Versionsabhängige Suche nach MI
                    For i = MinMiVersion To MaxMiVersion Step 50
                        Dim value As Integer = i
                        Try
                            Mi = GetMapInfoObject(MapinfoPro, value)

                            If Not Mi Is Nothing Then
                                Exit For
                            End If
                        Catch
                        End Try
                    Next
                End If

                If Mi Is Nothing Then
                    Try
                        Mi = GetMapInfoObject(MapinfoRuntime)
                    Catch ex As Exception
                        Globals.Info.Debug.Write(New WarningException("Info: MapInfo Runtime kann nicht automatisch ermittelt werden.", 0), Nothing)
                    End Try
                End If

                If Mi Is Nothing Then
                    ' Die Versionsabhängige Suche nach MI
                    For i = MinMiVersion To MaxMiVersion Step 50
                        Dim value As Integer = i
                        Try
                            Mi = GetMapInfoObject(MapinfoRuntime, value)

                            If Not Mi Is Nothing Then
                                Exit For
                            End If
                        Catch
                        End Try
                    Next
                End If

                If Mi Is Nothing Then
                    Throw New Exception(ERR_0064)
                Else
                    ' showErrMsg False, so a failing setting returns False here instead of
                    ' throwing from the constructor.
                    MiDo("SET PROGRESSBARS OFF", False)
                End If
            End If
        End Sub


        Public ReadOnly Property Name As String
            Get
                Return Mi.Name
            End Get
        End Property
        Public ReadOnly Property Version As String
            Get
                ' Example: Version "1950" gives 19.5, shown as "19.5". CDbl and Format follow the
                ' current culture, so a decimal comma is turned back into a dot.
                Return Format(CDbl(Mi.Version) / 100, "0.0").Replace(",", ".")
            End Get
        End Property


        Public ReadOnly Property FullVersion As String
            Get
                Return $"{MiFullVersion} Build {MiBuildNumber}"
            End Get
        End Property

        Private ReadOnly Property MiFullVersion As String
            Get
                ' The mask puts dots before the last two digits, e.g. 1950 gives "19.5.0".
                Return Format(Mi.Eval(String.Format("SystemInfo({0})", 19)).ConvertTo(Of Integer)(0), "##\.#\.#")
            End Get
        End Property

        Private ReadOnly Property MiBuildNumber As String
            Get
                Return Mi.Eval(String.Format("SystemInfo({0})", 18)).ConvertTo(Of String)("")
            End Get
        End Property

        Public ReadOnly Property LastErrorCode As Integer
            Get
                Return Mi.LastErrorCode
            End Get
        End Property

        Public ReadOnly Property LastErrorMessage As String
            Get
                Return Mi.LastErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' A new list is built on every read. Names are reduced to the lowercased file name without
        ''' path or extension, e.g. "C:\Tools\Abc.MBX" gives "abc".
        ''' </summary>
        Public ReadOnly Property RunningApplications As List(Of String)
            Get
                _runningApplications = New List(Of String)

                Dim mbApplications As DMBApplications = CType(Mi.MBApplications, DMBApplications)

                For Each removeApp As DMapBasicApplication In mbApplications
                    Dim appName As String = IO.Path.GetFileNameWithoutExtension(removeApp.FullName)
                    _runningApplications.Add(appName.ToLower())
                Next
                Return _runningApplications
            End Get
        End Property

        Public ReadOnly Property GetMI() As MapInfoApplication
            Get
                Return Mi
            End Get
        End Property

        ''' <summary>
        ''' Führt einen Basic Befehl aus
        ''' </summary>
        ''' <param name="kom">Kommando</param>
        Public Function MiDo(kom As String, Optional showErrMsg As Boolean = True) As Boolean

            Try
                ' Progress bars are switched off before every command. A failure there is ignored
                ' so it never replaces the command's own result.
                Mi.Do("SET PROGRESSBARS OFF")
            Catch
            End Try

            Try
                Mi.Do(kom)
                Return True
            Catch ex As Exception
                ' With showErrMsg False any error gives False. Otherwise the error is turned into
                ' an exception from the last MapInfo error code, logged and thrown, so with the
                ' default this never returns False.
                If Not showErrMsg Then
                    Return False
                Else
                    Dim e As Exception = GetLastException(kom, ex)
                    Globals.Info.Protocol.Write(e)
                    Throw e
                End If
            End Try
        End Function

        ''' <summary>
        ''' Führt einen Basic Befehl aus
        ''' </summary>
        ''' <param name="kom">Kommando</param>
        Public Function MiEval(kom As String, Optional showErrMsg As Boolean = True) As String
            Try
                Return Mi.Eval(kom)
            Catch ex As Exception
                ' Same rule as MiDo: Nothing on error when showErrMsg is False, otherwise logged
                ' and thrown.
                If Not showErrMsg Then
                    Return Nothing
                Else
                    Dim e As Exception = GetLastException(kom, ex)
                    Globals.Info.Protocol.Write(e)
                    Throw e
                End If
            End Try
        End Function


        ''' <summary>
        ''' convert from MapInfo string value to boolean
        ''' </summary>
        ''' <param name="s">MapInfo string value</param>
        ''' <returns>bool</returns>
        Public Shared Function CastStringToBoolean(s As String) As Boolean
            Return s.ToBool
        End Function

        ''' <summary>
        ''' Umwandlung eines Mapinfo-String-Feldes in einen Integer
        ''' </summary>
        ''' <param name="s">MapInfo string value</param>
        ''' <returns>Integer</returns>
        Public Function CastStringToInteger(s As String) As Integer
            Try
                ' Val reads only the leading number and always uses "." as decimal point, e.g.
                ' "12abc" gives 12. Values outside the Integer range make CInt fail, which gives
                ' 0.
                Return CInt(Val(s))
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Umwandlung eines Mapinfo-String-Feldes in einen Long-Wert
        ''' </summary>
        ''' <param name="s">MapInfo string value</param>
        ''' <returns>Long-Wert</returns>
        Public Function CastStringToLong(s As String) As Long
            Try
                Return CLng(Val(s))
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Umwandlung eines Mapinfo-String-Feldes in einen double
        ''' </summary>
        ''' <param name="s">MapInfo string value</param>
        ''' <returns>double</returns>
        Public Function CastStringToDouble(s As String) As Double
            Try
                ' "3.5" gives 3.5, but "3,5" gives 3, because Val stops at the comma.
                Return Val(s)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Umwandlung eines Mapinfo-Datums-Feldes in ein Directum-Datums-Feld
        ''' </summary>
        ''' <param name="value">MapInfo datum value</param>
        ''' <returns>string for datum SQL expression</returns>
        Public Function ConvertStringToDate(value As String) As String
            Return MiEval($"StringtoDate({HandleQuotes(value)})", False)
        End Function

        ''' <summary>
        ''' Berücksichtigung der nationalen Dezimaltrennzeichen einer double-Zahl
        ''' </summary>
        ''' <param name="d">double Zahl</param>
        ''' <returns>string file formats</returns>
        Public Function CastDoubleToString(d As Double) As String
            ' MapBasic reads "." as the decimal separator in every culture: 1234,5 (de) gives
            ' 1234.5.
            Return d.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Status- und Fehlerbehandlung bei MapInfo-Aufrufen
        ''' </summary>
        ''' <param name="cmd">aufgerufenr Basic-Befehl</param>
        ''' <param name="ex">Exeption-Objekt</param>
        ''' <returns>Exeption-Objekt</returns>
        ''' <remarks>Diese Methode wird unter anderem von MiDO und MiEval verwendet und sichert die zentrale Status- und Fehlerbehandlung CynoDor-intern.</remarks>
        Public Function GetLastException(cmd As String, ex As Exception) As Exception
            Dim msg As String = LastErrorMessage
            Dim err As Integer = LastErrorCode

            ' Listed codes become WarningException with ErrorNumber set. Any other code ends as a
            ' plain Exception that carries cmd, code, message and the original exception.
            Select Case err
                Case 1311 'WarningException
                    Return New WarningException(msg, 0) With {.ErrorNumber = err}
                Case 1362
                    Return New WarningException($"Eine Tabelle mit gleichen Namen ist bereits geöffnet.{Environment.NewLine}({msg})", 0) With {.ErrorNumber = err}
                Case 1571 'Sortier-Fehler
                    Return New WarningException($"Ungültige Sortierspalte. Bitte überprüfen Sie die Konfigurationsdatei der Fachmoduls.{Environment.NewLine}({msg})", 0) With {.ErrorNumber = err}
                Case 1651 'Geometrietyp Warning
                    Return New WarningException($"Ungültiger Geometrietyp.{Environment.NewLine}({msg})", 0) With {.ErrorNumber = err}
                Case 1812 'Remove Map Objects Fehler
                    Return New WarningException(msg, 0) With {.ErrorNumber = err}
                Case 1839 'Tabelle bereits als anderere Name geöffnet
                    Return New WarningException($"Die Tabelle ist bereits unter einem anderen Namen geöffnet.{Environment.NewLine}({msg})", 0) With {.ErrorNumber = err}
                Case 1959 'The value is smaller than maximum value.
                    Return New WarningException(msg, 0) With {.ErrorNumber = err}
                Case 1960 'Falsche Datentyp Wert
                    Return New WarningException($"Ungültiger Datentyp bei einer Tabellenspalte. Bitte überprüfen Sie ihre Einstellungen im Management.{Environment.NewLine}({msg})", 0) With {.ErrorNumber = err}
                Case 1962 'Achtung Wert gespeichert
                    Return New WarningException(msg, 0) With {.ErrorNumber = err}
                Case 1966 'Concurrency error updating %s tabelle
                    Return New WarningException($"Die Tabellenstruktur wurde von einem anderen Anwender verändert. Bitte laden Sie die Gruppe neu.{Environment.NewLine}({msg})", 0) With {.ErrorNumber = err}
                Case 2782 'Fehler beim Öffnen des Tileservices
                    Return New WarningException($"Fehler beim Öffnen des Tileservices{Environment.NewLine}({msg})", 0) With {.ErrorNumber = err}
                Case 2339 'A call to an invalid function was made
                    ' Only this message of code 2339 gets its own warning, and without
                    ' ErrorNumber.
                    If ex.Message.ContainsIC("DB_KanteOhneKnoten") Then
                        Return New WarningException($"Eine Kante (Haltung / Leitung / Rinne / Gerinne) muss zwischen zwei Knoten (Schacht / Anschlusspunkt / Bauwerk) digitalisiert werden.{Environment.NewLine}Löschen Sie die falsch digitalisierte Kante oder verwerfen Sie bitte die Änderungen über das Ribbon Relation > Wiederherstellen!", 0)
                    Else
                        ' Other 2339 messages continue to the generic handling below.
                        Exit Select
                    End If
            End Select

            ' Matches the German runtime message text, ignoring case.
            If ex.Message.ContainsIC("nicht initialisierte object-Variable") Then
                Return New Exception($"{cmd} - Für diese Funktion fehlt das benötigte graphische Objekt. (ErrorCode: {err}, ErrorMessage: {msg})", ex)
            End If

            Return New Exception($"{cmd} (ErrorCode: {err}, ErrorMessage: {msg})", ex)
        End Function

        ''' <summary>
        ''' Integrieren von Anfuehrungszeichen
        ''' </summary>
        Public Function HandleQuotes(val As String) As String Implements IGisCommon.HandleQuotes
            ' Nothing becomes an empty quoted literal.
            If val Is Nothing Then
                Return """"""
            End If

            ' Embedded quotes are doubled, e.g. ab"c becomes "ab""c".
            Return """" & val.Replace("""", """""") & """"

        End Function

        Public Function ExportWorkspace(fName As String, windowId As Integer) As Boolean
            ' Calls Mi.Do directly, so errors reach the caller unconverted and unlogged. Returns
            ' True or throws.
            Mi.Do($"Save MWS Window ({windowId}) DEFAULT {windowId} AS {HandleQuotes(fName)}")
            Return True
        End Function

        ''' <summary>
        ''' Entfernt Abfragetabellen, die durch Erstellen von Index bzw. beim Ausfüllen entstehen
        ''' </summary>
        Public Sub CloseQueryTab()
            Dim nr As String = MiEval(String.Format(CmdSelInfo, 2), True)
            ' Only a non-empty name from SelectionInfo is examined.
            If Not nr.IsEmpty Then
                Dim tabTyp As Integer = MiEval(String.Format(CmdTabInfo, nr, 3), True).ConvertToInt(-1)
                ' A value that cannot be converted gives -1, so such a table stays open.
                If tabTyp = 2 Then 'nur query
                    MiDo($"Close Table {nr}")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Remove from the MapBasic  All Query/Temp Tables
        ''' </summary>
        Public Sub CloseQuerysAndTempTables()
            ' Counts down because closing a table renumbers the tables after it; counting up would
            ' skip some.
            For i = Integer.Parse(MiEval("Numtables()", False)) To 1 Step -1
                Dim tabname As String = MiEval(String.Format(CmdTabInfo, i, 1))
                ' Closes a table if TableInfo attribute 7 is true, or if its path starts with the
                ' user's temp folder (ignoring case).
                If MiEval(String.Format(CmdTabInfo, tabname, 7), False).ToBool OrElse
                   MiEval(String.Format(CmdTabInfo, i, 19)).StartsWithIC(IO.Path.GetTempPath()) Then
                    MiDo($"Close Table {tabname} Interactive")
                End If
            Next i
        End Sub

        Public Sub CloseQuerys()
            For i = Integer.Parse(MiEval("Numtables()", False)) To 1 Step -1
                Dim tabname As String = MiEval(String.Format(CmdTabInfo, i, 1))
                If MiEval(String.Format(CmdTabInfo, tabname, 7), False).ToBool Then _
                   MiDo($"Close Table {tabname} Interactive")
            Next i
        End Sub


        ''' <summary>
        ''' Legt ein BASIC-Befehlwort in MI aus
        ''' </summary>
        ''' <param name="command">Basic-Komando (ohne Zeilenumbrüche)</param>
        ''' <param name="showErrMsg">Setzt sich ein Fehler ein, dass passiert, wenn der Wert auf True gesetzt wird</param>
        ''' <returns>Flag, ob Anweisung(en) erfolgreich mit MiDo durchgeführt wurden</returns>
        Public Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
            Return MiDo(command, showErrMsg)
        End Function
        ''' <summary>
        ''' Abfrage eines Skalares
        ''' </summary>
        ''' <param name="command">Basic-Komando (ohne Zeilenumbrüche)</param>
        ''' <param name="showErrMsg">Setzt sich ein Fehler ein, dass passiert, wenn der Wert auf True gesetzt wird</param>
        ''' <returns>Auslesewert ohne Konversion, als String</returns>
        Public Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
            Try
                ' The result always goes into the fixed table TmpScalar, so two overlapping calls
                ' use the same table. showErrMsg applies to the command and to the read.
                MiDo($"{command} INTO {TblTmpScalar} NOSELECT Fetch First from {TblTmpScalar}", showErrMsg)
                Return MiEval("tmpScalar.col1", showErrMsg)
            Finally
                ' Runs even after a failure. Errors are suppressed so a missing TmpScalar cannot
                ' hide the original exception.
                MiDo($"Close Table {TblTmpScalar}", False)
            End Try
        End Function

        ''' <summary>
        ''' Projektionsdefinition
        ''' </summary>
        Public Function ProjektionsClause(projektion As IGis.GisProjection) As String
            ' The Gauss-Krüger cases differ only in the fourth parameter, which steps by 3, and
            ' the seventh, which steps by 1,000,000. Any other projection throws.
            Select Case projektion
                Case IGis.GisProjection.Keine
                    Return $"CoordSys NonEarth Units {HandleQuotes("m")}"

                Case IGis.GisProjection.Gauss_Krüger_D_r_zone3
                    Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 9, 0, 1, 3500000, 0"

                Case IGis.GisProjection.Gauss_Krüger_D_r_zone4
                    Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 12, 0, 1, 4500000, 0"

                Case IGis.GisProjection.Gauss_Krüger_D_r_zone5
                    Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 15, 0, 1, 5500000, 0"

                Case IGis.GisProjection.Gauss_Krüger_D_r_zone6
                    Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 18, 0, 1, 6500000, 0"

                Case Else
                    Throw New NotImplementedException(" ProjectionsClause")
            End Select
        End Function

        ''' <summary>
        ''' Setzt die SetBounds-Eigenschaft der Tabelle, damit der Tab nur in dem bestimmten Bereich angezeigt wird. 
        ''' </summary>
        ''' <param name="tblName"></param>
        Public Sub SetTableBounds(tblName As String)

            Try
                ' The text from TableInfo attribute 29 is run as a Set statement. Any failure
                ' leaves the table unchanged.
                Dim expression As String = MiEval(String.Format(CmdTabInfo, tblName, 29))
                MiDo($"Set {expression}")
            Catch
            End Try
        End Sub


        ''' <summary>
        ''' Setzt als Distanzeinheit in mapInfo
        ''' </summary>
        ''' <param name="unit">m,ft,Mile,Lk,km,in,ch,rd,yd</param>
        Public Sub SetDistanceUnit(Optional unit As String = "m")
            Try
                ' Errors, such as an unknown unit, are ignored.
                MiDo($"Set Distance Units {HandleQuotes(unit)}")
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Ruft eine Menuefunktion anhand des ID auf.
        ''' </summary>
        ''' <param name="id"></param>
        Public Sub RunMenuCommandId(id As Integer)
            ' Mi.Do directly, so errors are thrown unconverted.
            Mi.Do($"Run Menu Command ID {id}")
        End Sub
    End Class
End Namespace
