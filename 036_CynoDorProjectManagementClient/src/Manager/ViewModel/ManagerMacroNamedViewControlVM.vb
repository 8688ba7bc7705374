' Stores map views as macros. GetContent finds the map window in front in the GIS application and
' builds a command string from its distance units, center and zoom, which becomes the macro text.
' Adding is allowed only in the user context. Overwriting additionally needs a selected, writable
' macro and a confirmation, and both leave the macro untouched when the content is empty. The GIS
' application object is created on first use and kept, while the window ID is resolved anew for
' each view.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData


Namespace Manager.ViewModel
    Public Class ManagerMacroNamedViewControlVM
        Inherits ManagerMacroContentControlVM

#Region " Properties "

        Protected Overrides Property FileFilter As String = "Ansichts-Dateien (*.txt,*.view)#*.txt;*.view|Alle Dateien (*.*)#*.*"
        Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.View
        Protected Overrides Property DefaultAddMacroWithGroup As Boolean = False
        Public Overrides Property TopicID As Integer = 20014
        Public Overrides Property DetailsControl As ContentControl = New MacroTextContentControl
        ''' <summary>
        ''' Derived from the context; the setter ignores assignments.
        ''' </summary>
        Public Overrides Property CanAdd As Boolean
            Get
                Return ContextType = ContextType.User
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Assignments are ignored; the value follows the current context and selection.
        ''' </summary>
        Public Overrides Property CanOverwrite As Boolean
            Get
                ' Editieren nur bei persönlichen Makros, und nicht für Template-User
                Return ContextType = ContextType.User AndAlso
                    SelectedMacro.IsNotNull AndAlso
                    SelectedMacro.IsReadonly = False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

#End Region

#Region " Methods "

        Protected Overrides Sub AddItem()
            If CanAdd = False Then
                Exit Sub
            End If

            ' An empty result means no view could be built, so nothing is added.
            Dim content = GetContent()
            If content.IsNotEmpty Then
                AddMacro(GetName(), content)
            End If
        End Sub

        Protected Overrides Sub OverwriteItem()
            If CanOverwrite = False Then
                Exit Sub
            End If

            If Helper.MessageBoxYesNo($"Wollen Sie {SelectedMacro.Name.Highlight()} wirklich überschreiben?", "Warnung", SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) <> MessageBoxResult.Yes Then Exit Sub

            Dim content = GetContent()
            If content.IsNotEmpty Then
                SelectedMacro.Text = content
            End If
        End Sub

        Private ReadOnly Property Gis As Global.CynoDor.Gis.MapInfo.Application
            Get
                ' The running MapInfo Pro (as the relation exporter takes it), found on first use.
                If _gis Is Nothing Then
                    _gis = New Global.CynoDor.Gis.MapInfo.Application()
                End If
                Return _gis
            End Get
        End Property
        Private _gis As Global.CynoDor.Gis.MapInfo.Application

        ''' <summary>
        ''' Zero doubles as "not resolved", because assigning Nothing to an Integer stores 0, so the
        ''' lookup reruns on each read until a non-zero ID is cached. It looks for a map-type window
        ''' whose Id equals the front map alias and parses that Id as the number. No match, an empty
        ''' alias or an unsupported window call leaves 0, and the last two also show an error
        ''' message.
        ''' </summary>
        Private ReadOnly Property WindowID As Integer
            Get
                If _windowID = Nothing Then
                    'aktives Fensters auswählen
                    Dim frontmap = Gis.FrontMapAlias()
                    If String.IsNullOrEmpty(frontmap) = False Then
                        'id aus frontmap 
                        For i = 0 To Gis.Windows.Count - 1
                            Dim win = Gis.Window(i)
                            Try
                                If win.Typ = Global.CynoDor.Contracts.Gis.IGisApplication.IWindow.WindowTyp.Map AndAlso
                                   win.Id = frontmap Then
                                    _windowID = Integer.Parse(win.Id)
                                    'id -> window
                                    Exit For
                                End If
                            Catch ex As NotImplementedException
                                Gis.Window(-1)
                                Fehler.Protocol.Write(ex)
                                Helper.MessageBoxOk("Ansicht konnte nicht erstellt werden!", SharedUI.Windows.TaskDialog.TaskDialogIcon.ErrorMsg)
                                _windowID = Nothing
                                Return Nothing
                            End Try
                        Next
                    Else
                        Helper.MessageBoxOk("Das aktive Fenster muss ein Kartenfenster sein!", SharedUI.Windows.TaskDialog.TaskDialogIcon.ErrorMsg)
                        _windowID = Nothing
                    End If
                End If

                Return _windowID
            End Get
        End Property
        Private _windowID As Integer


        ''' <summary>
        ''' Ansicht liefern: aktuelle Ausschnittsbegrenzung mit Koordinateneinheit
        ''' </summary>
        Protected Overrides Function GetContent() As String

            ' Any failure, including a window Id that is not numeric, is shown to the user and
            ' yields an empty string.
            Try
                ' Resolve the front map window anew for each view.
                _windowID = Nothing
                Dim winMapper = 0

                ' 0 means no map window was found, so the method falls through to the empty
                ' result.
                If WindowID > winMapper Then
                    Dim mapper = Gis.Map(WindowID)
                    Dim DistStr = $"Mapperinfo({WindowID},22)"
                    ' The value returned by this query is re-applied with Set and also starts the
                    ' result string, ahead of the mapper's own unit.
                    Dim oldDist = Gis.MiEval(DistStr, True)                                        'aktuelle Einheiten
                    Dim DistUnit = mapper.DistanceUnitShortName
                    Gis.MiDo("Set " & oldDist, True)                                               ' Original wiederherstellen
                    Gis.MiDo($"Set Distance Units ""{DistUnit}""", True)


                    Dim MiCenterX = Gis.MiEval($"Mapperinfo({WindowID},3)", True)
                    Dim MiCenterY = Gis.MiEval($"Mapperinfo({WindowID},4)", True)

                    ' Zoom is formatted with en-US culture so the decimal separator is a point in
                    ' every locale: 1.5 stays "1.5" instead of becoming "1,5".
                    Dim Zoom = mapper.Zoom.ToString(New CultureInfo("en-US"))
                    ' Example: center values 10 and 50, zoom 1.5 and unit "km" give Set <queried
                    ' value> Set Map Window FrontWindow() Center (10,50) Zoom 1.5 Units "km".
                    Return $"Set {oldDist} Set Map Window FrontWindow() Center ({MiCenterX},{MiCenterY}) Zoom {Zoom} Units ""{DistUnit}"""
                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try

            Return ""
        End Function


#End Region

    End Class
End Namespace
