' Builds theme macros from the thematic layers of the map window that is in front in MapInfo Pro.
' GetContent exports that window's workspace, parses its shades and legends, and turns each shade
' into a macro text. A single result is used directly, and several are offered in a ThemeChooser
' dialog. AddItem stores the result as a new macro, and OverwriteItem replaces the selected
' macro's text. Both work only in the user context.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.MessageBoxResult
Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.Management.Gis
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.Windows

Namespace Manager.ViewModel
  Public Class ManagerMacroThemeControlVM
    Inherits ManagerMacroContentControlVM

#Region "Overrides"

    Protected Overrides Property FileFilter As String = "Themen-Dateien (*.txt,*.theme)#*.txt;*.theme|Alle Dateien (*.*)#*.*"
    Protected Overrides Property MacroType As MacroTypeEnum = MacroTypeEnum.Theme
    Public Overrides Property TopicID As Integer = 20015
    Public Overrides Property DetailsControl As ContentControl = New MacroTextContentControl

#End Region

#Region "Properties"

    ''' <summary>
    ''' The value is computed from the context and assignments are ignored, so adding is possible
    ''' only in the user context.
    ''' </summary>
    Public Overrides Property CanAdd As Boolean
      Get
        Return ContextType = ContextType.User
      End Get
      Set(value As Boolean)
        'nothing to do
      End Set
    End Property

    ''' <summary>
    ''' This is also computed: it needs the user context and a selected macro that is not read-only,
    ''' and the setter does nothing.
    ''' </summary>
    Public Overrides Property CanOverwrite As Boolean
      Get
        Return ContextType = ContextType.User AndAlso SelectedMacro.IsNotNull() AndAlso Not SelectedMacro.IsReadonly
      End Get
      Set(value As Boolean)
        'nothing to do
      End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The chosen shade's ShadeName becomes the macro name and its built text the content. When
    ''' GetContent returns Nothing (no map, no theme or a cancelled dialog), nothing is added.
    ''' </summary>
    Protected Overrides Sub AddItem()
      If CanAdd = False Then Exit Sub

      Dim content As ThemeShadeVM = GetContent()

      If content.IsNotNull Then
        AddMacro(content.ShadeName, content.MacroText)
      End If
    End Sub

    ''' <summary>
    ''' The user must confirm first. Then only the Text of the selected macro is replaced and its
    ''' name stays as it was.
    ''' </summary>
    Protected Overrides Sub OverwriteItem()
      If CanOverwrite = False Then Exit Sub
      If Helper.MessageBoxYesNo(String.Format("Wollen Sie {0} wirklich überschreiben?", SelectedMacro.Name.Highlight), "Warnung", TaskDialog.TaskDialogIcon.Warning) = Yes Then
        Dim content As ThemeShadeVM = GetContent()

        If content.IsNotNull Then
          SelectedMacro.Text = content.MacroText
        End If
      End If
    End Sub

#End Region

#Region "Gis"

    Private _gis As IGisMain

    ''' <summary>
    ''' The connection is created on first use and kept for the lifetime of this view model.
    ''' </summary>
    Private ReadOnly Property Gis As IGisMain
      Get
        ' The running MapInfo Pro (as the relation exporter takes it), found on first use.
        If _gis Is Nothing Then
          _gis = New CynoDor.Gis.MainGis(New CynoDor.Gis.MapInfo.Application())
        End If

        Return _gis
      End Get
    End Property

    Private _windowId As Integer

    Private ReadOnly Property WindowId As Integer
      Get
        ' Zero means not yet read, so the lookup repeats until a map is in front. GetContent clears
        ' it, so each theme reads the map that is in front at that time.
        If _windowId = 0 Then
          _windowId = Gis.GisApplication.FrontMapAlias
        End If

        Return _windowId
      End Get
    End Property

    Private Function GetContent() As ThemeShadeVM
      Dim res As ThemeShadeVM = Nothing

      _windowId = 0

      ' A value of zero or less means no map window is in front, which leads to the error message
      ' and a Nothing result.
      If WindowId > 0 Then
        Dim layers As New List(Of String)
        Dim shades As New List(Of ThemeShadeVM)

        Dim map As IGisApplication.IMapper = Gis.GisApplication.Map(WindowId)
        Dim mapinfoApp As CynoDor.Gis.MapInfo.Application = Gis.GisApplication
        Dim wsFilePath As String = MIWorkspaceExporter.ExportWorkspace(mapinfoApp, WindowId)
        Dim layerList = MIWorkspaceExporter.GetMapinfoLayers(mapinfoApp, WindowId)
        Dim miWorkspaceParser As New MIWorkspaceParser(wsFilePath, layerList)

        For i As Integer = 0 To map.Layers.Count - 1
          Dim layer As IGisApplication.IMapper.ILayer = map.Layer(i)

          If layer.Typ = IGisApplication.IMapper.ILayer.LayerTyp.Thematic Then
            Dim layerName As String = layer.Name
            ' The name is cut from its last opening parenthesis on, so "Parcels (Area)" becomes
            ' "Parcels " with the trailing space kept. This base name is used to find the shades.
            Dim idx As Integer = layerName.LastIndexOf("(")
            layerName = layerName.Remove(idx)

            ' Several thematic layers can share one base name, and this list makes sure their
            ' shades are collected only once.
            If Not layers.Contains(layerName) Then
              layers.Add(layerName)

              Dim shadeList As IEnumerable(Of MIWorkspaceParser.Shade) =
                  From Shade As MIWorkspaceParser.Shade
                  In miWorkspaceParser.Shades
                  Where Shade.Layername.IsEqual(layerName, True)
                  Select Shade

              For Each shade In shadeList
                Dim shadeText As String = shade.Text.ToString()
                ' The second word of the shade text is replaced with the layer name. For "shade 3
                ' with X", i1 is 6, newText is "3 with X", i2 is 1 + 6 = 7, and the result is
                ' "shade " & layerName & " with X".
                Dim i1 As Integer = shadeText.IndexOf(" ") + 1
                Dim newText As String = shadeText.Remove(0, i1)

                Dim i2 As Integer = newText.IndexOf(" ") + i1
                newText = shadeText.Substring(0, i1) & layerName & shadeText.Remove(0, i2)

                Dim textLegend As String = String.Empty

                Dim layerID As Integer = shade.Layerid
                ' The first legend whose layer id string matches the shade's layer id is taken,
                ' and its "layer N" reference is rewritten to "layer prev".
                Dim legend As MIWorkspaceParser.Legend =
                  miWorkspaceParser.Legends.Where(Function(l) l.layerid = layerID.ToString()).
                  Select(Function(l) l).FirstOrDefault

                If legend IsNot Nothing Then
                  textLegend = legend.Text.ToString()
                  Dim layerPrev As String = String.Format("layer {0}", legend.layerid)
                  textLegend = textLegend.Replace(layerPrev, "layer prev")
                End If

                ' Blocks are joined with a blank line between them: the shade line, the style
                ' replacement if there is one, the legend text and the command that opens the
                ' legend window.
                Dim macroText As String = newText & Environment.NewLine & Environment.NewLine
                If Not String.IsNullOrEmpty(shade.StyleReplace) Then
                  macroText &= shade.StyleReplace & Environment.NewLine & Environment.NewLine
                End If
                macroText &= textLegend & Environment.NewLine & Environment.NewLine
                macroText &= "Open Window Legend"
                Dim vm As New ThemeShadeVM With {.Shade = shade, .LayerName = layerName, .MacroText = macroText}
                shades.Add(vm)
              Next
            End If
          End If
        Next

        ' One shade is returned directly. Several go to a modal ThemeChooser, owned by the window
        ' containing Owner, which preselects the first; closing it without a true result gives
        ' Nothing.
        If shades.Count = 1 Then
          Return shades.First
        ElseIf shades.Count > 1 Then
          Dim chooser As New ThemeChooser
          chooser.ViewModel.ThematicLayerData = shades
          If Owner.IsNotNull Then
            chooser.Owner = Window.GetWindow(Owner)
          End If
          If chooser.ShowDialog.GetValueOrDefault Then
            Return chooser.ViewModel.SelectedThematicLayer
          End If
        Else
          MsgBox("Es ist kein Thema in der Karte vorhanden.", vbInformation, "Info")
        End If
      Else
        MsgBox("Mapinfo ist nicht aktiv.", MsgBoxStyle.Exclamation, "Fehler")
      End If

      Return Nothing
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Holds one candidate theme: the base layer name, the parsed shade and the macro text built for
  ''' it.
  ''' </summary>
  Public Class ThemeShadeVM

    Public Property LayerName As String
    Public Property Shade As MIWorkspaceParser.Shade
    Public Property MacroText As String

    Public ReadOnly Property ShadeName As String
      Get
        ' Used as the new macro's name, joining the layer name and the shade's column expression
        ' with " - ".
        Return String.Format("{0} - {1}", LayerName, Shade.ColumnExpression)
      End Get
    End Property

  End Class
End Namespace
