Option Explicit On
Imports CynoDor.Shared
Imports CynoDor.Data.ADO

Namespace Global.CynoDor.Data.Tables.User
    ''' <summary>
    ''' Klasse um Pfade aus Tabelle 'Pfade' zu verwalten.
    ''' </summary>
    ''' <remarks>Datei: Data/Tables/User/Pfade.vb</remarks>
    Public Class Pfade
        Public Const TableName As String = "Pfade"
        Public Const ColID As String = "Pfad_id"
        Public Const ColBezeichnung As String = "Bezeichnung"
        Public Const ColZugriffspfad As String = "Netzwerkpfad"
        Public Const ColServerpfad As String = "Pfad"
        Public Const ColInternetcitypfad As String = "InternetCityPfad"

        Private _dv As DataView

        Public Enum AppTyp
            InternetCity
            Project
        End Enum

        Public Sub New(ByVal dtPfade As DataTable)
            ' One view serves all lookups. Each method sets its own filter and clears it
            ' afterwards, and GetPath relies on the filter set by its caller.
            Me._dv = New DataView(dtPfade)
        End Sub

        ''' <summary>
        ''' Ermittelt den Namen des Pfades
        ''' </summary>
        ''' <param name="pathID">Vorgabe der PfadID</param>
        ''' <remarks>Datei: Data/Tables/User/Pfade.vb</remarks>
        Public Function GetPathName(ByVal pathID As Int32) As String
            GetPathName = ""
            Dim rowFilter As String = "Pfad_id=" & pathID
            _dv.RowFilter = rowFilter
            If _dv.Count > 0 Then
                ' The first matching row is used if an id occurs more than once; an unknown id
                ' gives "".
                GetPathName = DataTools.GetTrimmedRecValueS(_dv(0).Row, ColBezeichnung)
            End If
            _dv.RowFilter = ""
        End Function


        ''' <summary>
        ''' Ermittelt die ID eines Pfades
        ''' </summary>
        ''' <param name="bezeichnung">Bezeichnung des Pfades</param>
        ''' <remarks>Datei: Data/Tables/User/Pfade.vb</remarks>
        Public Function GetPathID(ByVal bezeichnung As String) As Int32
            GetPathID = 0
            Dim rowFilter As String = "Bezeichnung=" & CynoDor.Data.ADO.Tools.HQ(bezeichnung)
            _dv.RowFilter = rowFilter
            If _dv.Count > 0 Then
                ' Unknown names give 0; with duplicate names the first row is used.
                GetPathID = DataTools.GetRecValueI(_dv(0).Row, ColID)
            End If
            _dv.RowFilter = ""
        End Function

        ''' <summary>
        ''' Ermittelt den Pfad zu einer PfadID
        ''' </summary>
        ''' <param name="pfadID">Vorgabe der PfadID</param>
        ''' <param name="pfadName">Rückgabe: Name des Pfades, falls Pfad vorhanden, andernfalls leerstring</param>
        ''' <param name="pfad">Rückgabe: PfadID zu gegebener PfadID, falls Pfad vorhanden, andernfalls leer</param>
        ''' <remarks>Datei: Data/Tables/User/Pfade.vb</remarks>
        Public Function GetPfadByID(ByVal pfadID As Int32, ByRef pfadName As String, ByRef pfad As String) As Boolean

            'zusätzlicher Task um für den internen Internetcity pfad zumonitorien
            'dazu wird jetzt die Netzwerkpfad verwendet

            pfad = ""
            GetPfadByID = False
            Dim rowFilter As String = "Pfad_id=" & pfadID
            _dv.RowFilter = rowFilter
            If _dv.Count > 0 Then
                pfadName = DataTools.GetTrimmedRecValueS(_dv(0).Row, ColBezeichnung)
                pfad = GetPath()
            End If
            _dv.RowFilter = ""
            ' Returns True only when the resolved directory exists. A found row whose directory is
            ' missing still fills pfadName and pfad but returns False. An unknown id leaves pfad
            ' empty and pfadName unchanged.
            If IO.Directory.Exists(pfad) Then
                Return True
            End If
        End Function

        ''' <summary>
        ''' Ermittelt die PfadID zu einem Pfadnamen
        ''' </summary>
        ''' <param name="pfadName">Vorgabe des PfadNamens</param>
        ''' <param name="pfadID">Rückgabe: PfadID zu gegebenem Pfadnamen, falls Pfad vorhanden, andernfalls nichts</param>
        ''' <param name="pfad">Rückgabe: Pfad zu gegebenem Pfadnamen, falls Pfad vorhanden, andernfalls leerstring</param>
        ''' <remarks>Datei: Data/Tables/User/Pfade.vb</remarks>
        Public Function GetPfadByName(ByVal pfadName As String, ByRef pfadID As Int32, ByRef pfad As String) As Boolean
            pfad = ""
            GetPfadByName = False
            Dim rowFilter As String = "Bezeichnung=" & CynoDor.Data.ADO.Tools.HQ(pfadName)
            _dv.RowFilter = rowFilter
            If _dv.Count > 0 Then
                pfadID = DataTools.GetTrimmedRecValueS(_dv(0).Row, ColID)
                pfad = GetPath()
            End If
            _dv.RowFilter = ""
            ' Same rule as GetPfadByID: a found row whose directory is missing still fills pfadID
            ' and pfad but returns False.
            If IO.Directory.Exists(pfad) Then
                Return True
            End If
        End Function

        ''' <summary>
        ''' Ermittelt die Pfade aus Pfade
        ''' </summary>
        ''' <param name="pathID">ID des Pfades</param>
        ''' <param name="appType">Internet City oder Project?</param>
        Private Function GetPaths(ByVal pathID As Int32, ByVal appType As Pfade.AppTyp) As String()
            Dim result As String() = Nothing
            Dim rowFilter As String = "Pfad_id=" & pathID

            _dv.RowFilter = rowFilter
            Dim relpath As String
            If _dv.Count > 0 Then
                Select Case appType
                    Case Pfade.AppTyp.InternetCity
                        ' For InternetCity, the InternetCity path comes first if it is filled, and
                        ' the resolved network or server path is appended after it. An empty
                        ' InternetCity path leaves only the latter. Example: "X:\ic\" and
                        ' "\\srv\winbank\" give {"X:\ic\", "\\srv\winbank\"}.
                        relpath = DataTools.GetTrimmedRecValueS(_dv(0).Row, ColInternetcitypfad)
                        If relpath <> "" Then
                            ReDim result(0)
                            result(0) = relpath
                        End If
                        If result IsNot Nothing Then
                            ' Grows the array by one: Length 1 becomes upper bound 1, which means
                            ' two entries.
                            ReDim Preserve result(result.Length)
                        Else
                            ReDim result(0)
                        End If
                        result(result.Length - 1) = GetPath()
                    Case Pfade.AppTyp.Project
                        ' Project always gets exactly one entry, so for a known id the result is
                        ' never empty.
                        ReDim result(0)
                        result(0) = GetPath()
                End Select
            Else
                ' An unknown path id is an error, not an empty result.
                Dim message As String = CynoDor.Resources.Resources.DLG_0256
                message = String.Format(message, pathID)
                Throw New Exception(message)
            End If
            _dv.RowFilter = ""
            Return result
        End Function

        ''' <summary>
        ''' Ermittelt den Pfad anhand eines Masteraspfades (aus Pfade)
        ''' </summary>
        ''' <returns>Pfad</returns>
        Private Function GetPath() As String
            ' Reads the first row of the current view, so the caller must first set a filter that
            ' leaves at least one row.
            Dim netzwerkpfad As String = DataTools.GetTrimmedRecValueS(_dv(0).Row, ColZugriffspfad)
            ' When the network path points at a share on this machine (\\MACHINENAME\, ignoring
            ' case), the local server path is used instead, provided that directory exists;
            ' otherwise the network path is returned. Example: on machine SRV1, Netzwerkpfad
            ' "\\srv1\winbank" and Pfad "D:\winbank" give "D:\winbank" if that folder exists.
            If InStr(UCase(netzwerkpfad), "\\" & UCase(Environment.MachineName) & "\") Then
                Dim serverPfad As String = DataTools.GetTrimmedRecValueS(_dv(0).Row, ColServerpfad)
                If Not IO.Directory.Exists(serverPfad) Then
                    GetPath = netzwerkpfad
                Else
                    GetPath = serverPfad
                End If
            Else
                GetPath = netzwerkpfad
            End If
        End Function

        ''' <summary>
        ''' Ermittelt den Speicherplatz eines Filerinhaltes basierend auf einem Masteraspfad (aus Pfade) und einem Relativenpfad.
        ''' </summary>
        ''' <param name="pathID">Masteraspfadid</param>
        ''' <param name="appType">Internet City oder Project?</param>
        ''' <param name="relPath">Optional: Relativer Pfad</param>
        ''' <returns>Speicherplatz</returns>
        Public Function GetFilePath(ByVal pathID As Int32, ByVal appType As Pfade.AppTyp, ByVal relPath As String, ByVal checkExist As Boolean) As String
            If checkExist = False Then
                Dim paths() As String = GetPaths(pathID, appType)
                ' Without the existence check the first candidate is used as is. relPath is
                ' appended by plain concatenation, so the separator has to come from one of the
                ' two parts.
                Return paths(0) & relPath
            Else
                Return GetFilePath(pathID, appType, relPath)
            End If
        End Function


        ''' <summary>
        ''' Ermittelt den Speicherplatz eines Filerinhaltes basierend auf einem Masteraspfad (aus Pfade) und einem Relativenpfad.
        ''' </summary>
        ''' <param name="pathID">Masteraspfadid</param>
        ''' <param name="appType">Internet City oder Project?</param>
        ''' <param name="relPath">Optional: Relativer Pfad</param>
        ''' <returns>Speicherplatz</returns>
        Private Function GetFilePath(ByVal pathID As Int32, ByVal appType As Pfade.AppTyp, ByVal relPath As String) As String
            Dim result As String = Nothing
            Dim paths() As String
            paths = Me.GetPaths(pathID, appType)
            ' Candidates are tried in GetPaths order, and the first one under which the file
            ' exists wins.
            For Each pfad As String In paths
                result = pfad & relPath
                If IO.File.Exists(result) Then
                    Exit For
                End If
            Next
            ' When no candidate holds the file, the message names the path built from the first
            ' candidate, not the last one tried.
            If Not IO.File.Exists(result) Then
                'Pfad um relative Pfadangabe ergänzen
                result = paths(0) & relPath
                'Fehler: ist InternetCity (oder geoprojekt), auf dem Laufwerk des Laufwerksbuchstabens kann nicht zugegriffen werden (online Server nicht verbunden?)
                Dim message As String = CynoDor.Resources.Resources.IC_ERR_0004
                message = String.Format(message, result)
                Throw New Exception(message)
            End If
            GetFilePath = result
        End Function

        ''' <summary>
        ''' Gibt True zurück, wenn bezogen auf einen Pfad, ein Relativpfad existiert.
        ''' Ermittlung aus Berechnung (geoascalc.mdb); Pfade, Ziele.
        ''' </summary>
        ''' <param name="pfad">Pfad zum relativen Pfad</param>
        ''' <returns>True wenn Pfadeinträge vorhanden, andernfalls False</returns>
        Public Function GetRelativPfad(ByVal pfad As String) As Boolean
            Dim relativPfad As String = Nothing
            Dim pfadID As Int32
            Return GetRelativPfad(pfad, relativPfad, pfadID)
        End Function

        ''' <summary>
        ''' Gibt True zurück, wenn bezogen auf einen Pfad, ein Relativpfad existiert.
        ''' Ermittlung aus Berechnung (geoascalc.mdb); Pfade, Ziele.
        ''' </summary>
        ''' <param name="pfad">Pfad zur Prüfung</param>
        ''' <param name="pfadID">PfadID des Prüfungspfades, im Fall eines relativen Pfades</param>
        ''' <returns>True wenn vorhanden, andernfalls False</returns>
        Public Function GetRelativPfad(ByVal pfad As String, ByRef pfadID As Int32) As Boolean
            Dim relativPfad As String = Nothing
            Return GetRelativPfad(pfad, relativPfad, pfadID)
        End Function

        ''' <summary>
        ''' Gibt True zurück, wenn bezogen auf einen Pfad, ein Relativpfad existiert.
        ''' Ermittlung aus Berechnung (geoascalc.mdb); Pfade, Ziele.
        ''' </summary>
        ''' <param name="pfad">Pfad zur Prüfung</param>
        ''' <param name="relativPfad">Relativer Pfad, falls vorhanden, leerstring sofern nicht vorhanden</param>
        ''' <returns>True wenn vorhanden, andernfalls False</returns>
        Public Function GetRelativPfad(ByVal pfad As String, ByRef relativPfad As String) As Boolean
            Dim pfadID As Int32
            Return GetRelativPfad(pfad, relativPfad, pfadID)
        End Function

        ''' <summary>
        ''' Gibt True zurück, wenn bezogen auf einen Pfad, ein Relativpfad existiert.
        ''' Ermittlung aus Berechnung (geoascalc.mdb); Pfade, Ziele.
        ''' </summary>
        ''' <param name="pfad">Pfad zur Prüfung</param>
        ''' <param name="relativPfad">Relativer Pfad, falls vorhanden, leerstring sofern nicht vorhanden</param>
        ''' <param name="pfadID">PfadID des Prüfungspfades, im Fall eines relativen Pfades</param>
        ''' <returns>True wenn vorhanden, andernfalls False</returns>
        Public Function GetRelativPfad(ByVal pfad As String, ByRef relativPfad As String, ByRef pfadID As Int32) As Boolean
            Dim groupPathID As Int32 = 0
            Dim fixPfad As String
            Dim fixPfadServer As String
            Dim i As Integer
            Dim relPfad As String = ""

            _dv.RowFilter = ""

            ' The whole table is searched unfiltered. For each row the network path is tried
            ' before the server path, and the first row that matches ends the search.
            For i = 0 To _dv.Count - 1
                fixPfad = DataTools.GetTrimmedRecValueS(_dv(i).Row, ColZugriffspfad)
                If fixPfad <> "" AndAlso GetRelativPfad(fixPfad, pfad, relPfad) Then
                    groupPathID = CInt(_dv(i)(ColID))
                    Exit For
                Else
                    fixPfadServer = DataTools.GetTrimmedRecValueS(_dv(i).Row, ColServerpfad)
                    If fixPfadServer <> "" Then
                        If GetRelativPfad(fixPfadServer, pfad, relPfad) Then
                            groupPathID = CInt(_dv(i)(ColID))
                            Exit For
                        End If
                    End If
                End If
            Next i

            ' A Pfad_id of 0 or less counts as no match. On False the ByRef arguments keep the
            ' values they came in with.
            If groupPathID > 0 Then
                pfadID = groupPathID
                relativPfad = relPfad
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Ermittelt einen relativen Pfad bezogen auf einen Mutterpfad
        ''' </summary>
        ''' <param name="fixPfad">Mutterpfad</param>
        ''' <param name="pfad">Zu prüfender Pfad</param>
        ''' <returns>True, wenn relativer Pfad ermittelt werden kann, andersenfalls False</returns>
        Public Function GetRelativPfad(ByVal fixPfad As String, ByVal pfad As String, ByRef relativPfad As String) As Boolean
            'Checks whether "fixPfad" is a part of "pfad".
            relativPfad = ""

            ' Both paths are trimmed first, so surrounding blanks in the table or the input do not
            ' prevent a match.
            fixPfad = Trim(fixPfad)
            pfad = Trim(pfad)

            ' The comparison ignores case, and the relative part is cut off after the length of
            ' the trimmed parent path. Example: "\\srv\winbank" and "\\SRV\winbank\proj\a.dat"
            ' give "\proj\a.dat".
            If InStr(UCase(pfad), UCase(fixPfad)) Then
                relativPfad = Mid(pfad, Len(fixPfad) + 1, Len(pfad))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Ermittelt die zum Nutzerverzeichnis passenden Pfaddaten (Pfad_id, Pfadname, Pfad) aus Tabelle Pfade
        ''' </summary>
        ''' <param name="cynodorDir">Datenbankpfad, ohne Datenbankdateiname, z.B. '\winbank' oder '\\server\winbank'</param>
        ''' <param name="pfadID">Pfad_id, falls vorhanden, andernfalls 0 (Null)</param>
        ''' <param name="pfadName">Pfadname, falls vorhanden, andernfalls Leerstring</param>
        ''' <returns>True, wenn Pfad_Id vorhanden, andernfalls False</returns>
        ''' <remarks>.NET-Version für Pfad.PfadFromPro in Project File Manager (Pfad.Bas).
        ''' '\\server\winbank' für Klienten/ Anmeldungs- und Metrologieprojekt;
        ''' '\winbank' für Stand-Alone-Projekt
        ''' </remarks>
        ''' <history>16.07.2011</history>
        Public Function GetProPfadID(ByVal cynodorDir As String, ByRef pfadName As String, ByRef pfadID As Int32) As Boolean
            Dim groupPathID As Int32 = 0
            Dim masterpfadName As String = ""
            Dim zugriffspfad As String
            Dim serverpfad As String
            Dim i As Integer

            ' The ByRef results are reset first, so on the exception path they are 0 and empty.
            pfadID = 0
            pfadName = ""
            _dv.RowFilter = ""

            For i = 0 To _dv.Count - 1

                ' The first row is the fallback. With a non-empty table that row is returned
                ' unless a later rule picks another.
                If i = 0 Then
                    groupPathID = CInt(_dv(i)(ColID))
                    masterpfadName = DataTools.GetTrimmedRecValueS(_dv(i).Row, ColBezeichnung)
                End If

                serverpfad = DataTools.GetTrimmedRecValueS(_dv(i).Row, ColServerpfad)
                If serverpfad <> "" Then
                    ' A server path contained in cynodorDir decides at once and ends the loop.
                    If InStr(UCase(cynodorDir), UCase(serverpfad)) Then
                        ' wenn Serverpfad "\\maps\winbank" und cynodorDir = "\\maps\winbank"
                        groupPathID = CInt(_dv(i)(ColID))
                        masterpfadName = DataTools.GetTrimmedRecValueS(_dv(i).Row, ColBezeichnung)
                        Exit For
                    End If
                End If

                zugriffspfad = DataTools.GetTrimmedRecValueS(_dv(i).Row, ColZugriffspfad)
                ' A matching network path replaces the current choice, but the loop continues. A
                ' later row can still override it through its own network path or, finally, its
                ' server path.
                If zugriffspfad <> "" AndAlso InStr(UCase(cynodorDir), UCase(zugriffspfad)) Then
                    groupPathID = CInt(_dv(i)(ColID))
                    masterpfadName = DataTools.GetTrimmedRecValueS(_dv(i).Row, ColBezeichnung)
                End If
            Next i

            ' The method throws only when the chosen row has a Pfad_id of 0 or less, for example
            ' with an empty table.
            If groupPathID > 0 Then
                pfadName = masterpfadName
                pfadID = groupPathID
                Return True
            Else
                'Fehler: kein MasterPfad vorhanden. Alle geschriebenen Pfade müssen ein aktives Verzeichnis in Pfade haben.
                Dim message As String = CynoDor.Resources.Resources.ERR_0005
                Throw New Exception(message)
            End If
        End Function

    End Class
End Namespace
