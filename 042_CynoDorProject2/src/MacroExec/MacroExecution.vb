' Runs stored macros by type and handles window layouts: StoreFensterInBuffer exports the current
' workspace and keeps only what follows its table-opening lines, while RestoreWindow replays a
' layout command and hides the close button of the main map window. ExecuteMacro chooses the path
' from the macro type.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis
Imports CynoDor.Project.ManagementData
Imports MapInfo.Types
Imports CynoDor.Project.Management.Shared

Namespace MacroExec
Public Class MacroExecution

    Private Shared ReadOnly Property AppGis As IGisApplication
        Get
            Return Globals.Info.MainGis.GisApplication
        End Get
    End Property

    Public Shared Function StoreFensterInBuffer() As String

        Dim anz As Integer

        anz = AppGis.Windows.Count

        ' With no open windows nothing is exported, and an empty string signals that.
        If anz = 0 Then Return ""

        Dim fnBufferNew As String = Path.Combine(Globals.Info.TempPath, "~WindowBuffer.wor")
        Dim fnBuffer As String = Path.Combine(Globals.Info.TempPath, "WindowBuffer.wor")

        CType(AppGis, CynoDor.Gis.MapInfo.Application).ExportWorkspace(fnBuffer)

        Dim SaveMapobjectsText As String

        SaveMapobjectsText = ""


        ' nur die Fensterdefinitionen herauskopieren

        Using sr As New StreamReader(fnBuffer, Encoding.GetEncoding(1252))

            Dim line As String = ""
            ' Skips lines up to the first OPEN TABLE line, then the whole run of OPEN TABLE lines,
            ' so copying starts at the first line after them.
            Do
                line = sr.ReadLine()
            Loop Until line Is Nothing OrElse line.ToUpper.StartsWith("OPEN TABLE ")
            Do While line IsNot Nothing AndAlso line.ToUpper.StartsWith("OPEN TABLE ")
                line = sr.ReadLine()
            Loop

            Using sw As New StreamWriter(fnBufferNew, False, Encoding.GetEncoding(1252))
                ' Each pass writes the held line and reads the next; the WriteLine after the loop
                ' writes the last line read once EndOfStream is reached.
                Do
                    sw.WriteLine(line)
                    line = sr.ReadLine()
                Loop Until sr.EndOfStream
                sw.WriteLine(line)
            End Using
        End Using

        File.Delete(fnBuffer)

        Return fnBufferNew

    End Function

    Private Shared Sub RestoreWindow(kom As String)

        Dim anz As Integer

        anz = AppGis.Windows.Count

        ' bestimmte Fenster optional ausblenden
        If anz > 0 Then
            If MessageBox.Show("Sollen die aktuell geöffneten Fenster vorher geschlossen werden", Project.Management.Shared.Globals.AppInfo.AppName, MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                ' Always closes index 0, because each close moves the remaining windows down by
                ' one.
                For i As Integer = 1 To anz
                    AppGis.Window(0).Close()
                Next
            End If
        End If

        AppGis.Execute(kom, True)

        ' Bearbeitung doppelt durchführen (umschaltung wvs Datei) 

        AppGis.Execute(kom, True)

        anz = AppGis.Windows.Count

        Dim ind As Integer = 0
        ' A map window sets ind to its index and a HAUPTFENSTER window resets it to 0, so the last
        ' of these wins; e.g. [Browser, Map, Map] with no main window leaves ind at 2, and window
        ' 2 loses its close button.
        For i As Integer = 0 To anz - 1
            Dim w = AppGis.Window(i)
            If w.Typ = IGisApplication.IWindow.WindowTyp.Map Then ind = i

            Select Case w.Name.ToUpper
                Case "HAUPTFENSTER", "HAUPTFENSTER:1"
                    w.ShowCloseButton = False
                    ind = 0
            End Select
        Next

        If ind <> 0 Then AppGis.Window(ind).ShowCloseButton = False

    End Sub

    Public Shared Sub ExecuteMacro(macroType As MacroTypeEnum, macroId As Guid)
        ' Window-layout macros are replayed here, the three map-related types go to
        ' MapBasicEntryPoints, and types not listed do nothing.
        Select Case macroType
            Case MacroTypeEnum.Analysis
                Dim text = MapBasicEntryPoints.GetMacroText(macroId.ToString)
            Case MacroTypeEnum.Fensteranordnung
                RestoreWindow(MapBasicEntryPoints.GetMacroText(macroId.ToString))
            Case MacroTypeEnum.Thematische_Karte, MacroTypeEnum.Kartenansicht, MacroTypeEnum.Kartenmacro
                MapBasicEntryPoints.ExecuteMacro(macroId.ToString)
        End Select
    End Sub

End Class
End Namespace
