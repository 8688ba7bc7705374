' Wraps one MapInfo window, found either by its position in the window list or by its window ID,
' and reads its size, title, table and type through WindowInfo expressions. A position is turned
' into an ID when the wrapper is built, while a wrapper built from an ID looks up its position
' only when Num is first read. SaveCloneWindow saves a workspace and then trims the file down to
' the map block of this window.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Extensions

Namespace MapInfo
Partial Public Class Application
    Inherits BaseApplicationGis

    Private Class WindowInfo
        Inherits BaseWindowInfo

        Public Sub New(ByVal gisApp As Application)
            MiAppGis = gisApp
            ' Without a number, the ID is resolved by Id from the current mapper window, and the
            ' position by Num.
            _winNum = -1
        End Sub

        Public Sub New(ByVal winNum As Integer, ByVal gisApp As Application)
            _winNum = winNum
            MiAppGis = gisApp

            ' Numbers below 100 are zero-based positions, and the ID is read with
            ' WindowInfo(position + 1, 13). Larger numbers are taken as window IDs, and the
            ' position is left at -1 for Num to resolve later.
            If winNum < 100 Then
                Dim kom As String = String.Format("WindowInfo({0}, {1})", Num + 1, 13)
                _winId = MiAppGis.MiEval(kom, False).ToString
            Else
                _winId = CStr(winNum)
                _winNum = -1
            End If
        End Sub

        Public Overrides ReadOnly Property Width As Integer
            Get
                Dim kom As String = String.Format("WindowInfo({0}, {1})", Id, 4)
                ' Val reads the leading number and gives 0 for text without one, so Width and
                ' Height never throw on parsing.
                Width = CInt(Val(MiAppGis.MiEval(kom, False)))
            End Get
        End Property

        Public Overrides ReadOnly Property Height As Integer
            Get
                Dim kom As String = String.Format("WindowInfo({0}, {1})", Id, 5)
                Height = CInt(Val(MiAppGis.MiEval(kom, False)))
            End Get
        End Property

        Public Overrides ReadOnly Property Id As String
            Get
                ' Falls back to the current mapper window. When none exists either, a
                ' WarningException is thrown.
                If _winId Is Nothing Then
                    _winId = MiAppGis.GetMapperWindowId()
                End If

                If _winId Is Nothing Then
                    Throw New WarningException(Resources.Resources.WRN_0109)
                End If

                Return _winId
            End Get
        End Property

        Public Overrides Property Name As String
            Get
                Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 1), False)
            End Get
            Set
                MiAppGis.MiDo(String.Format("Set Window {0} Title {1}", Id, If(Value.IsNotEmpty, MiAppGis.HandleQuotes(Value), "default")))
            End Set
        End Property

        Public Overrides ReadOnly Property Table As String
            Get
                Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 10), False)
            End Get
        End Property

        Public Overrides ReadOnly Property Num As Integer
            Get
                ' -1 means unresolved; GetWinNum then returns the zero-based position, or 0 when
                ' the ID is not found.
                If _winNum = -1 Then
                    Dim winId As String = Id
                    _winNum = MiAppGis.GetWinNum(winId)
                End If

                Return _winNum
            End Get
        End Property

        Public Overrides ReadOnly Property Typ As IGisApplication.IWindow.WindowTyp
            Get
                Dim winTyp As Integer = MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 3), False).ConvertTo(Of Integer)(0)
                ' Several codes map to Unknown on purpose, and codes not listed throw
                ' NotImplementedException.
                Select Case winTyp
                    Case 1
                        Typ = IGisApplication.IWindow.WindowTyp.Mapper
                    Case 2
                        Typ = IGisApplication.IWindow.WindowTyp.Table
                    Case 3
                        Typ = IGisApplication.IWindow.WindowTyp.ThemeMapper
                    Case 4
                        Typ = IGisApplication.IWindow.WindowTyp.Browser
                    Case 19
                        Typ = IGisApplication.IWindow.WindowTyp.Graph
                    Case 25
                        Typ = IGisApplication.IWindow.WindowTyp.Report
                    Case 27
                        Typ = IGisApplication.IWindow.WindowTyp.Unknown
                    Case 28
                        Typ = IGisApplication.IWindow.WindowTyp.ThreeDmapper
                    Case 35
                        Typ = IGisApplication.IWindow.WindowTyp.Unknown
                    Case 36
                        Typ = IGisApplication.IWindow.WindowTyp.Geoscape
                    Case 1001
                        Typ = IGisApplication.IWindow.WindowTyp.SplitView
                    Case 1002
                        Typ = IGisApplication.IWindow.WindowTyp.SingleView
                    Case 1003
                        Typ = IGisApplication.IWindow.WindowTyp.SplitViewHorizontal
                    Case 1007
                        Typ = IGisApplication.IWindow.WindowTyp.BubbleCursor
                    Case 1008
                        Typ = IGisApplication.IWindow.WindowTyp.Histo
                    Case 1009
                        Typ = IGisApplication.IWindow.WindowTyp.Unknown
                    Case 1010
                        Typ = IGisApplication.IWindow.WindowTyp.Unknown
                    Case 1011
                        Typ = IGisApplication.IWindow.WindowTyp.Raster3D
                    Case Else
                        Throw New NotImplementedException($"WinTyp {winTyp.ToString.Highlight} nicht implementiert.")
                End Select
            End Get
        End Property

        Public Overrides Property ShowCloseButton As Boolean
            Get
                Return MiAppGis.MiEval($"WindowInfo({Id}, 16)").ToBool
            End Get
            Set
                MiAppGis.MiDo($"Set Window {Id} SysMenuClose {If(Value, "On", "Off")}")
            End Set
        End Property

        Private ReadOnly Property MiAppGis As Application

        Public Overrides Sub SaveAs(ByVal fileName As String, ByVal pWidth As Integer, ByVal pHeight As Integer,
                                    ByVal pTyp As IGisApplication.IWindow.PicType)
            ' The Type clause gets the name of the PicType member. The size clause is added only
            ' when both sizes are positive.
            Dim kom As String = $"Save Window {Id} As ""{fileName}"" Type(""{pTyp}"")"
            If pWidth > 0 AndAlso pHeight > 0 Then
                kom &= $" Width {pWidth} pt Height {pHeight} pt"
            End If
            MiAppGis.MI().Do(kom)
        End Sub

        Public Overrides Sub Close()
            MiAppGis.MiDo($"Close Window {Id}")
        End Sub

        Public Overrides Sub SetAsFrontWindow()
            MiAppGis.MiDo($"Set Window {Id} Front")
        End Sub

        ''' <summary>
        ''' The window's title is temporarily set to a marker and a whole workspace is saved. The
        ''' original title is then restored, and the file is rewritten to keep only the last map
        ''' block before the marker title line, that line being replaced by one setting the restored
        ''' title.
        ''' </summary>
        Public Overrides Sub SaveCloneWindow(ByVal fileName As String)
            Dim sName As String = Name
            ' Setting an empty title resets it to the default. If the title then reads as before,
            ' it already was the default, so sName becomes empty and the restore sets default
            ' again.
            Name = ""
            If sName = Name Then
                sName = ""
            End If
            Name = "CynoDorCloneWindow"
            MiAppGis.MiDo($"Save Workspace As {MiAppGis.HandleQuotes(fileName)}")

            Name = sName

            Dim sb As New Text.StringBuilder()
            Using oReader As New IO.StreamReader(fileName, Text.Encoding.GetEncoding(1252))
                Dim rowIn As String = oReader.ReadLine()
                While rowIn IsNot Nothing
                    ' Each MAP FROM line starts the buffer again, so only the last map block
                    ' before the marker survives; without such a line the whole file up to the
                    ' marker is kept.
                    If rowIn.Trim.StartsWithIC({"MAP FROM "}) Then
                        sb = New Text.StringBuilder
                        sb.AppendLine(rowIn)
                    Else
                        ' The marker is compared in upper case, and the loop stops there, dropping
                        ' every line after it.
                        If rowIn.Trim.IsEqual($"Set Window FrontWindow() Title {MiAppGis.HandleQuotes("CynoDorCloneWindow".ToUpper)}", True) Then
                            sb.AppendLine($"Set Window FrontWindow() Title {MiAppGis.HandleQuotes(Name)}")
                            Exit While
                        Else
                            sb.AppendLine(rowIn)
                        End If
                    End If
                    rowIn = oReader.ReadLine
                End While
            End Using

            ' The file is read and written in code page 1252.
            IO.File.WriteAllText(fileName, sb.ToString, Text.Encoding.GetEncoding(1252))
        End Sub
    End Class

End Class
End Namespace
