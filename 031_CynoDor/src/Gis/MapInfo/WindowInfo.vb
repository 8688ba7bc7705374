' Represents one MapInfo window for the owning Application. It holds a window id and a 0-based
' window number, and either one can be resolved from the other when needed. Every property queries
' or commands MapInfo afresh through WindowInfo(...) or Set Window statements keyed on Id. Only
' the id and number are kept. Id falls back to the first map window when none was given, and Num
' is found by scanning the window list. SaveCloneWindow saves a workspace and then trims it to the
' part belonging to this map window.
Imports MapInfo.Types
Imports CynoDor.Contracts.Gis
Imports System.Text

Namespace Gis.MapInfo
    Partial Public Class Application
        Inherits BaseApplicationGis

        Private Class WindowInfo
            Inherits BaseApplicationGis.BaseWindowInfo

            ''' <summary>
            ''' A number of -1 means Num is found later from Id, and Id in turn from the first map
            ''' window.
            ''' </summary>
            Public Sub New(ByVal gisApp As Application)
                _MiAppGis = gisApp
                _winNum = -1
            End Sub

            Public Sub New(ByVal winNum As Integer, gisApp As Application)
                _winNum = winNum
                _MiAppGis = gisApp

                ' Values below 100 are 0-based window numbers and are passed 1-based to
                ' WindowInfo: number 2 queries WindowInfo(3, 13). Larger values are used as the
                ' window id itself, and the number is left to Num.
                If winNum < 100 Then
                    Dim cmdWindowId As String = String.Format("WindowInfo({0}, {1})", Num + 1, 13)
                    _winId = MiAppGis.MiEval(cmdWindowId, False).ToString
                Else
                    _winId = winNum
                    _winNum = -1
                End If
            End Sub

            Public Overrides ReadOnly Property Width As Integer
                Get
                    Dim info As String = String.Format("WindowInfo({0}, {1})", Id, 4)
                    ' Val yields 0 for an empty or non-numeric result instead of throwing.
                    Return Val(MiAppGis.MiEval(info, False))
                End Get
            End Property

            Public Overrides ReadOnly Property Height As Integer
                Get
                    Dim info As String = String.Format("WindowInfo({0}, {1})", Id, 5)
                    Return Val(MiAppGis.MiEval(info, False))
                End Get
            End Property

            Public Overrides ReadOnly Property Id As String
                Get
                    ' Resolved on first access and then kept. A WarningException is thrown when no
                    ' map window exists.
                    If _winId Is Nothing Then _winId = MiAppGis.GetMapperWindowId
                    If _winId Is Nothing Then Throw New CynoDor.Shared.Error.WarningException(Resources.Resources.WRN_0109)
                    Return _winId
                End Get
            End Property

            Public Overrides Property Name As String
                Get
                    Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 1), False)
                End Get
                Set(ByVal Value As String)
                    Dim title As String
                    ' An empty value passes the unquoted keyword default instead of an empty
                    ' quoted title.
                    If Value.IsNotEmpty Then
                        title = MiAppGis.HandleQuotes(Value)
                    Else
                        title = "default"
                    End If
                    MiAppGis.MiDo(String.Format("Set Window {0} Title {1}", Id, title))
                End Set
            End Property

            Public Overrides ReadOnly Property Table As String
                Get
                    Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 10), False)
                End Get
            End Property

            Public Overrides ReadOnly Property Num As Integer
                Get
                    ' Resolved once from Id through GetWinNum. An id not in the list gives 0.
                    If _winNum = -1 Then
                        Dim winId As String = Id
                        _winNum = MiAppGis.GetWinNum(winId)
                    End If
                    Return _winNum
                End Get
            End Property


            Public Overrides ReadOnly Property Typ As IGisApplication.IWindow.WindowTyp
                Get
                    ' A non-numeric result becomes 0 and falls to Case Else. Several different
                    ' codes all map to Legende.
                    Dim WinTyp As Integer = MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 3), False).ConvertTo(Of Integer)(0)
                    Select Case WinTyp
                        Case 1 : Return IGisApplication.IWindow.WindowTyp.Map
                        Case 2 : Return IGisApplication.IWindow.WindowTyp.Browser
                        Case 3 : Return IGisApplication.IWindow.WindowTyp.Layout
                        Case 4 : Return IGisApplication.IWindow.WindowTyp.Graph
                        Case 19 : Return IGisApplication.IWindow.WindowTyp.ButtonPad
                        Case 25 : Return IGisApplication.IWindow.WindowTyp.ToolBar
                        Case 27 : Return IGisApplication.IWindow.WindowTyp.Legende
                        Case 28 : Return IGisApplication.IWindow.WindowTyp.Graph3D
                        Case 35 : Return IGisApplication.IWindow.WindowTyp.Legende
                        Case 36 : Return IGisApplication.IWindow.WindowTyp.LegendDesigner
                        Case 1001 : Return IGisApplication.IWindow.WindowTyp.Help
                        Case 1002 : Return IGisApplication.IWindow.WindowTyp.MapBasic
                        Case 1003 : Return IGisApplication.IWindow.WindowTyp.Message
                        Case 1007 : Return IGisApplication.IWindow.WindowTyp.Ruler
                        Case 1008 : Return IGisApplication.IWindow.WindowTyp.Info
                        Case 1009 : Return IGisApplication.IWindow.WindowTyp.Legende
                        Case 1010 : Return IGisApplication.IWindow.WindowTyp.Legende
                        Case 1011 : Return IGisApplication.IWindow.WindowTyp.MapInfo
                        Case Else : Throw New System.NotImplementedException(String.Format("WinTyp {0} nicht implementiert.", WinTyp.ToString.Highlight))
                    End Select
                End Get
            End Property

            Public Overrides Property ShowCloseButton As Boolean
                Get
                    Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 16)).ToBool
                End Get
                Set(value As Boolean)
                    MiAppGis.MiDo(String.Format("Set Window {0} SysMenuClose {1}", Id, If(value, "On", "Off")))
                End Set
            End Property

            Private ReadOnly Property MiAppGis As Application
                Get
                    Return _MiAppGis
                End Get
            End Property

            Public Overrides Sub SaveAs(fileName As String, pWidth As Integer, pHeight As Integer, pTyp As IGisApplication.IWindow.PicType)
                ' pTyp is formatted by its enum name. Width and height, in points, are added only
                ' when both are positive.
                Dim cmd As String = String.Format("Save Window {0} As ""{1}"" Type(""{2}"")", Id, fileName, pTyp)
                If pWidth > 0 AndAlso pHeight > 0 Then cmd &= String.Format(" Width {0} pt Height {1} pt", pWidth, pHeight)
                MiAppGis.MiDo(cmd)
            End Sub

            Public Overrides Sub Close()
                MiAppGis.MiDo(String.Format("Close Window {0}", Id))
            End Sub

            Public Overrides Sub SetAsFrontWindow()
                MiAppGis.MiDo(String.Format("Set Window {0} Front", Id))
            End Sub

            ''' <summary>
            ''' Temporarily sets a marker title, saves the whole workspace and restores the title.
            ''' It then rewrites the file. Each "MAP FROM" line restarts the buffer, so only text
            ''' from the last such line onward is kept. Reading stops at the marker-title line,
            ''' which is replaced by the restored title. The file is read and written with code page
            ''' 1252.
            ''' </summary>
            Public Overrides Sub SaveCloneWindow(ByVal fileName As String)
                Dim actWinName As String = Me.[Name]
                ' Setting an empty name applies the default title. If the current title equals
                ' that default, actWinName becomes empty, so the restore below goes back to the
                ' default title instead of fixing it as text.
                Me.[Name] = ""
                If actWinName = Me.[Name] Then actWinName = ""

                Me.[Name] = "CynoDorCloneWindow"
                MiAppGis.MiDo(String.Format("Save Workspace As {0}", MiAppGis.HandleQuotes(fileName)))
                Me.[Name] = actWinName
                'jetzt noch den Namen im WorkSpace un am Anfang umbenennen
                Dim sb As New StringBuilder
                Using f As New IO.StreamReader(fileName, Encoding.GetEncoding(1252))
                    Dim line = f.ReadLine
                    Do Until line Is Nothing
                        If line.Trim.StartsWithIC("MAP FROM ") Then
                            ' Drops everything before this map statement, including statements for
                            ' other windows.
                            sb = New StringBuilder
                            sb.AppendLine(line)
                        ElseIf line.Trim.IsEqual(String.Format("Set Window FrontWindow() Title {0}", MiAppGis.HandleQuotes("CynoDorCloneWindow".ToUpper)), True) Then
                            ' Name is read again here, so the workspace gets the restored title.
                            ' Lines after this one are not copied.
                            sb.AppendLine(String.Format("Set Window FrontWindow() Title {0}", MiAppGis.HandleQuotes(Me.[Name])))
                            Exit Do
                        Else
                            sb.AppendLine(line)
                        End If
                        line = f.ReadLine
                    Loop
                End Using
                IO.File.WriteAllText(fileName, sb.ToString, Encoding.GetEncoding(1252))
            End Sub
        End Class
    End Class
End Namespace
