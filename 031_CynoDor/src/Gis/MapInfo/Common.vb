' Wraps a MapInfo Pro instance to run and evaluate MapBasic text and to report host details. MiDo
' runs statements and MiEval evaluates expressions. On failure, each one either swallows the error
' or turns it through GetLastException into an exception that is logged and then thrown. Most
' other members build MapBasic strings and pass them to these two. HandleQuotes turns text into
' MapBasic string literals, and ExecuteScalar reads a single value through a temporary table.
Imports CynoDor.Shared.Error
Imports MapInfo.Types
Imports MapInfo.Types.Data
Imports CynoDor.Shared.Tools
Imports CynoDor.Contracts.Gis
Imports CynoDor.Shared.Error.Constants
Imports System.IO

Namespace Gis.MapInfo
Public Class Common
  Implements IGisCommon

  ''' <summary>
  ''' Set once by the constructor. Every MapBasic call in this class goes through it.
  ''' </summary>
  Public ReadOnly Property MiPro As IMapInfoPro

  Public Sub New(mapInfoApplication As IMapInfoPro)
    MiPro = mapInfoApplication
  End Sub


  Public Const SelectionName = "Selection"

  Friend Const CmdSelInfo = "SelectionInfo({0})" 'Infos zur Selection 1 := Name der ersten Tabelle 2 := Name der Selektion
  Friend Const CmdTabInfo = "TableInfo({0}, {1})" '(tabellenname, info field) 
                                                  '1 Tab path/filename
                                                  '2 Nr of records
                                                  '29 Xmin(x1)/Ymin(y1)/Xmax(x2)/Ymax(y2)

  Friend Const CmdMapperInfo = "MapperInfo({0}, {1})"
                                                  '6       "Zoomlevel1,Zoomlevel2"
  Friend Const TblTmpScalar = "TmpScalar"

  Public ReadOnly Property ApplicationPath As String
    Get
      ' The evaluated path goes through Path.GetDirectoryName, so its last segment or trailing
      ' separator is removed.
      Return Path.GetDirectoryName(MiEval("ProgramDirectory$()"))
    End Get
  End Property

  Public ReadOnly Property Name As String Implements IGisCommon.Name
    Get
      ' SystemInfo(4) is read as a boolean to choose between the two product names.
      Return If(MiEvalBool(String.Format("SystemInfo({0})", 4)), "Mapinfo Runtime", "MapInfo Pro")
    End Get
  End Property


  Public ReadOnly Property Version As String Implements IGisCommon.Version
    Get
      ' The integer is divided by 100 and formatted with one decimal. Any comma from the current
      ' culture is replaced, so 1750 gives "17.5" and 1700 gives "17.0".
      Return Format(MiEvalInt(String.Format("Systeminfo({0})", 3)) / 100, "0.0").Replace(",", ".")
    End Get
  End Property


  Public ReadOnly Property FullVersion As String Implements IGisCommon.FullVersion
    Get
      Return $"{ MiFullVersion} Build {MiBuildNumber}"
    End Get
  End Property

  Private ReadOnly Property MiFullVersion As String
    Get
      Dim i As Integer = MiEvalInt(String.Format("SystemInfo({0})", 19))
      ' The escaped dots are literals inserted between the last three digit places, so 1750 is
      ' formatted as "17.5.0".
      Return Format$(i, "##\.#\.#")
    End Get
  End Property


  Private ReadOnly Property MiBuildNumber() As String
    Get
      Return MiEval(String.Format("SystemInfo({0})", 18)).ConvertTo(Of String)("")
    End Get
  End Property

  Public ReadOnly Property RunningApplications As List(Of String) Implements IGisCommon.RunningApplications
    Get
      ' Returns the MBX path of each MapBasic application that MapInfo reports as loaded.
      Return MiPro.MapBasicApplications.Select(Function(r) r.MbxPath).ToList()
    End Get
  End Property

  Public Function GetMbApp(mbName As String) As IMapBasicApplication
    Return MiPro.GetMapBasicApplication(mbName)
  End Function

  ''' <summary>
  ''' Run MapBasic statement
  ''' </summary>
  ''' <param name="kom"></param>
  ''' <param name="showErrMsg"></param>
  Public Function MiDo(kom As String, Optional showErrMsg As Boolean = True) As Boolean
    Dim ok As Boolean = True
    Try
      ' Sent before every command. It has its own Try, so a host that rejects it never changes the
      ' result of the real command.
      MiPro.RunMapBasicCommand("SET PROGRESSBARS OFF", False)
    Catch
      ' Disable progressbars. If not supported ignore.
    End Try

    ' With showErrMsg False, a failure falls through to Return False. With True, the method
    ' returns True or throws, so it never returns False.
    Select Case showErrMsg
      Case False
        Try
          MiPro.RunMapBasicCommand(kom, False)
          Return True

        Catch ex As Exception
        End Try
      Case True
        Try
          MiPro.RunMapBasicCommand(kom, False)
          Return True

        Catch ex As Exception
          ' The translated exception is written to the protocol before it is thrown, so the log
          ' entry exists even if a caller catches it.
          Dim lastEx As Exception = GetLastException(kom, ex)
          Globals.Protocol.Write(lastEx)
          Throw lastEx
        End Try
    End Select
    Return False
  End Function

  ''' <summary>
  ''' Execute MapBasic command and return result
  ''' </summary>
  ''' <param name="cmd"></param>
  ''' <param name="showErrMsg"></param>
  ''' <returns></returns>
  Public Function MiEval(cmd As String, Optional showErrMsg As Boolean = True) As String Implements IGisCommon.Eval
    ' With showErrMsg False, a failure returns Nothing, which the typed wrappers below pass to
    ' their conversion calls. With True, it is logged and thrown as in MiDo.
    Select Case showErrMsg
      Case False
        Try
          Return MiPro.EvalMapBasicCommand(cmd)
        Catch ex As Exception
          Return Nothing
        End Try
      Case True
        Try
          Return MiPro.EvalMapBasicCommand(cmd)

        Catch ex As Exception
          Dim lastEx As Exception = GetLastException(cmd, ex)
          Globals.Protocol.Write(lastEx)
          Throw lastEx
        End Try
    End Select

  End Function

  Public Function MiEvalInt(kom As String, Optional showErrMsg As Boolean = True) As Integer
    ' An answer that cannot be converted yields the default 0.
    Return MiEval(kom, showErrMsg).ConvertTo(Of Integer)(0)
  End Function

  Public Function MiEvalBool(kom As String, Optional showErrMsg As Boolean = True) As Boolean
    Return MiEval(kom, showErrMsg).ToBool()
  End Function

  Public Shared Function CastStringToBoolean(s As String) As Boolean
    Return s.ToBool
  End Function

  Public Function CastStringToInteger(s As String) As Integer
    Try
      ' Val reads the leading numeric part with "." as the decimal point, so "12abc" gives 12.
      ' CInt then rounds half to even, so "2.5" gives 2. An overflow is caught and returns 0.
      Return CInt(Val(s))
    Catch ex As Exception
      Return 0
    End Try
  End Function
  Public Function CastStringToLong(s As String) As Long
    Try
      ' Same parsing as CastStringToInteger, widened to Long before overflow returns 0.
      Return CLng(Val(s))
    Catch ex As Exception
      Return 0
    End Try
  End Function


  Public Function CastStringToDouble(s As String) As Double
    Try
      ' Val already returns 0 for text without a leading number, such as "" or "abc".
      Return Val(s)
    Catch ex As Exception
      Return 0
    End Try
  End Function

  Public Function ConvertStringToDate(value As String) As String
    ' The value is quoted first. Errors are suppressed, so an invalid date gives Nothing.
    Return MiEval($"StringtoDate({HandleQuotes(value)})", False)
  End Function

  Public Function CastDoubleToString(d As Double) As String
    ' MapBasic reads "." as the decimal separator in every culture, e.g. 1234,5 (de) gives 1234.5.
    Return d.ToString(Globalization.CultureInfo.InvariantCulture)
  End Function

  ''' <summary>
  ''' Only a MapBasicException supplies an error code; anything else keeps 0 and falls to the
  ''' generic wrapper. The listed codes become WarningException with ErrorNumber set and no inner
  ''' exception. Several of them add a German user message, with the original text in parentheses on
  ''' a new line. All other cases return an Exception that names the command, code and message and
  ''' wraps ex as its inner exception.
  ''' </summary>
  Public Function GetLastException(cmd As String, ex As Exception) As Exception
    Dim msg = ex.Message
    Dim errCd = 0
    Dim mbex = TryCast(ex, MapBasicException)
    If mbex.IsNotNull() Then
      errCd = mbex.ErrorCode
      Select Case errCd
        Case 1311
          Return New WarningException(msg) With {.ErrorNumber = errCd}
        Case 1362
          Return New WarningException($"Eine Tabelle mit gleichen Namen ist bereits geöffnet.{Environment.NewLine}({msg})") With {.ErrorNumber = errCd}
        Case 1571
          Return New WarningException($"Ungültige Sortierspalte. Bitte überprüfen Sie die Konfigurationsdatei der Fachschale.{Environment.NewLine}({msg})") With {.ErrorNumber = errCd}
        Case 1651
          Return New WarningException($"Ungültiger Geometrietyp.{Environment.NewLine}({msg})") With {.ErrorNumber = errCd}
        Case 1839
          Return New WarningException($"Die Tabelle ist bereits unter einem anderen Namen geöffnet.{Environment.NewLine}({msg})") With {.ErrorNumber = errCd}
        Case 1959
          Return New WarningException(msg) With {.ErrorNumber = errCd}
        Case 1960
          Return New WarningException($"Ungültiger Datentyp bei einer Tabellenspalte. Bitte überprüfen Sie ihre Einstellungen im Management.{Environment.NewLine}({msg})") With {.ErrorNumber = errCd}
        Case 1966
          Return New WarningException($"Die Relationsstruktur wurde von einem anderen Anwender verändert. Bitte laden Sie die Gruppe neu.{Environment.NewLine}({msg})") With {.ErrorNumber = errCd}
        Case 2782
          Return New WarningException($"Fehler beim Öffnen des Tileservices{Environment.NewLine}({msg})") With {.ErrorNumber = errCd}
      End Select
      ' Checked only for MapBasic exceptions whose code matched no case above. It still ends with
      ' the command text, error code and message.
      If ex.Message.ContainsIC("nicht initialisierte object-Variable") Then
        Return New Exception($"{cmd} - Für diese Funktion fehlt das benötigte graphische Objekt. (ErrorCode: {errCd}, ErrorMessage: {msg})", ex)
      End If
    End If
    Return New Exception($"{cmd} (ErrorCode: {errCd}, ErrorMessage: {msg})", ex)
  End Function

  ''' <summary>
  ''' Nothing yields an empty literal of two DOUBLE_QUOTES. Otherwise each DOUBLE_QUOTES inside the
  ''' value is doubled before the value is wrapped, so the text can be embedded in a MapBasic
  ''' statement.
  ''' </summary>
  Public Function HandleQuotes(val As String) As String
    If val Is Nothing Then
      Return Constants.DOUBLE_QUOTES & Constants.DOUBLE_QUOTES
    End If
    Return Constants.DOUBLE_QUOTES & val.Replace(Constants.DOUBLE_QUOTES, Constants.DOUBLE_QUOTES & Constants.DOUBLE_QUOTES) & Constants.DOUBLE_QUOTES 'Correctly handles 1-character strings
  End Function

#Region "Workspace"
  Public Function ExportWorkspace(fName As String, windowId As Integer) As Boolean Implements IGisCommon.ExportWorkspace
    'see https://www.mapinfo.com/forum/viewtopic.php?f=1776&t=1778
    MiDo($"Save MWS Window ({windowId}) DEFAULT {windowId} AS {HandleQuotes(fName)}")
    ' Always True when reached, because MiDo with its default showErrMsg throws on failure instead
    ' of returning False.
    Return True
  End Function

#End Region

  Public Sub CloseQueryTab()
    ' An empty answer means there is no selection, so there is nothing to close.
    Dim sTab As String = MiEval(String.Format(CmdSelInfo, 2))
    If sTab.IsEmpty() Then Exit Sub
    ' Only a table whose TableInfo(…,3) value is 2 is closed. An answer that cannot be converted
    ' becomes -1 and leaves the table open.
    Dim iType As Integer = MiEval(String.Format(CmdTabInfo, sTab, 3)).ConvertToInt(-1)
    If iType <> 2 Then
      Exit Sub
    End If
    MiDo($"Close Table {sTab}")
  End Sub

  Public Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean Implements IGisCommon.Execute
    Return MiDo(command, showErrMsg)
  End Function


  Public Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String Implements IGisCommon.ExecuteScalar
    Try
      ' The command must accept a trailing INTO clause, and only col1 of the first row is
      ' returned. showErrMsg applies to this step and to reading the value.
      MiDo($"{command} INTO {TblTmpScalar} NOSELECT Fetch First from {TblTmpScalar}", showErrMsg)
      Return MiEval($"tmpScalar.col1", showErrMsg)
    Finally
      ' Runs even when the statement or the read failed. Errors are suppressed, so closing a table
      ' that was never opened does not hide the first exception.
      MiDo($"Close Table {TblTmpScalar}", False)
    End Try
  End Function

  Public Function ProjektionsClause(projektion As IGis.GisProjection) As String
    ' The gk cases differ in two values only: each next case adds 3 to the first and 1,000,000 to
    ' the second, e.g. gk4 uses 12 and 4500000. Unlisted values throw.
    Select Case projektion
      Case IGis.GisProjection.unit100
        ' The only non-earth case, in metres. It carries none of the projection numbers of the gk
        ' cases.
        Return $"CoordSys NonEarth Units {HandleQuotes("m")}"
      Case IGis.GisProjection.gk2
        Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 6, 0, 1, 2500000, 0"
      Case IGis.GisProjection.gk3
        Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 9, 0, 1, 3500000, 0"
      Case IGis.GisProjection.gk4
        Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 12, 0, 1, 4500000, 0"
      Case IGis.GisProjection.gk5
        Return $"CoordSys Earth Projection 8, 1000, {HandleQuotes("m")}, 15, 0, 1, 5500000, 0"
      Case Else
        Throw New NotImplementedException(" ProjectionsClause")
    End Select
  End Function


  Public Sub SetTableBounds(tblName As String)
    Try
      ' The evaluated bounds text is appended directly after Set, so it must form a complete Set
      ' clause by itself. A failure in either step is swallowed and leaves the current settings
      ' unchanged.
      Dim sBounds As String = MiEval(String.Format(Common.CmdTabInfo, tblName, 29))
      MiDo($"Set {sBounds}")
    Catch
      ' ignore
    End Try

  End Sub

  Public Sub SetDistanceUnit(Optional unit As String = "m")
    Try
      ' The unit is passed as a quoted literal. A rejected unit is ignored, and the previous
      ' distance unit stays in effect.
      MiDo($"Set Distance Units { HandleQuotes(unit)}")
    Catch
      ' ignore
    End Try
  End Sub

  Public Sub RunMenuCommandId(id As Integer)
    ' The id is inserted unquoted. A failure is logged and thrown by MiDo.
    MiDo($"Run Menu Command ID {id}")
  End Sub

  Public Function GetTable(tableName As String, Optional checkHidden As Boolean = True) As ITable Implements IGisCommon.GetTable
    ' The hidden-table catalog is searched only when this lookup gives Nothing and checkHidden is
    ' True. If both lookups find nothing, Nothing is returned.
    Dim tbl As ITable = MiPro.Catalog.Tables(tableName)
    If checkHidden AndAlso tbl.IsNull() Then
      tbl = MiPro.Catalog.HiddenTable(tableName)
    End If
    Return tbl
  End Function

End Class
End Namespace
