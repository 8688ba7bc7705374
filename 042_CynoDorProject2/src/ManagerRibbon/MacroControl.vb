' Builds a ribbon button Control for a macro. Both constructors set CurrentMacro first, because
' the private helpers derive tooltips, help ID and front-window requirement from its MacroType;
' icons default to the per-type set and are then overridden by the macro's own Icon string. The
' menu constructor takes caption and call target from the menu entry and also works out the parent
' ribbon control and the button's index.
Imports CynoDor.Gis.MapInfo64.Serializer
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared


Namespace ManagerRibbon
Public Class MacroControl
    Public Property ParentControlName As String
    ''' <summary>
    ''' The initial Control is replaced by the one each constructor builds.
    ''' </summary>
    Public Property RibbonControl As New Control
    Private Property CurrentMacro As Macro

    Public Sub New(macro As Macro, name As String, useLargeIcon As Boolean)
        CurrentMacro = macro

        Dim macroControl As New Control With {.Name = name}
        macroControl.Caption = macro.Name
        macroControl.Type = Control.TypeEnum.Button
        macroControl.SmallIconName = ManagerRibbonBl.GetMacroIcon(macro.MacroType, True, ManagerRibbonBl.IconTypeEnum.Default)
        macroControl.LargeIconName = ManagerRibbonBl.GetMacroIcon(macro.MacroType, False, ManagerRibbonBl.IconTypeEnum.Default)
        macroControl.ToolTipDescription = GetTooltipDescription()
        macroControl.ToolTipText = GetTooltipText()
        macroControl.ToolTipDisabledText = GetTooltipDisabledText()
        macroControl.IconDLL = ManagerRibbonBl.GetMacroIconDll(macro.MacroType)
        macroControl.RequiresFrontWindow = GetRequiresFrontWindow()
        macroControl.IsLarge = useLargeIcon
        macroControl.HelpId = GetMacroHelpId()
        macroControl.Visible = True
        macroControl.Enabled = True

        RibbonControl = macroControl

        If Not macro.Icon.IsNullOrEmpty Then
            If macro.Icon.StartsWith("pack://application:") Then
                Dim parts As String() = macro.Icon.Split(";")
                RibbonControl.IconDLL = parts(0).Substring(23)
                RibbonControl.SmallIconName = parts(1).Substring(10)
            ElseIf macro.Icon.IsNumeric Then
                RibbonControl.SmallIconName = $"/CynoDor.Management;component/Images/IconChooser/{macro.Icon}.png"
            Else
                ' Any other Icon is treated as a relative path: /img/x.png becomes img\x.png and
                ' the icon DLL is cleared.
                RibbonControl.SmallIconName = macro.Icon.Replace("/", "\")
                If RibbonControl.SmallIconName.StartsWith("\") Then RibbonControl.SmallIconName = RibbonControl.SmallIconName.Substring(1)
                RibbonControl.IconDLL = ""
            End If
            ' Custom icons use the same image for the small and large sizes.
            RibbonControl.LargeIconName = RibbonControl.SmallIconName
        End If
    End Sub

    Public Sub New(menuMacro As MenuMacro, name As String, useLargeIcon As Boolean, ind As Integer, parentName As String)
        CurrentMacro = menuMacro.Macro

        Dim macroControl As New Control With {.Name = name}
        macroControl.Type = Control.TypeEnum.Button
        macroControl.SmallIconName = ManagerRibbonBl.GetMacroIcon(menuMacro.Macro.MacroType, True, ManagerRibbonBl.IconTypeEnum.Default)
        macroControl.LargeIconName = ManagerRibbonBl.GetMacroIcon(menuMacro.Macro.MacroType, False, ManagerRibbonBl.IconTypeEnum.Default)
        macroControl.ToolTipDescription = GetTooltipDescription()
        macroControl.ToolTipText = GetTooltipText()
        macroControl.ToolTipDisabledText = GetTooltipDisabledText()
        macroControl.IconDLL = ManagerRibbonBl.GetMacroIconDll(menuMacro.Macro.MacroType)
        macroControl.RequiresFrontWindow = GetRequiresFrontWindow()
        macroControl.IsLarge = useLargeIcon
        macroControl.HelpId = GetMacroHelpId()
        macroControl.Visible = True
        macroControl.Enabled = True

        ' Unlike the first constructor, the caption comes from the menu entry, not the macro name.
        macroControl.Caption = menuMacro.MenuCaption

        ' Calling and CallingParameters are set only by this constructor, copied from the menu
        ' entry.
        macroControl.Calling = menuMacro.Calling
        macroControl.CallingParameters = menuMacro.CallingParameters

        RibbonControl = macroControl

        If Not menuMacro.Macro.Icon.IsNullOrEmpty Then
            ' Same icon rules as the first constructor.
            If menuMacro.Macro.Icon.StartsWith("pack://application:") Then
                Dim parts As String() = menuMacro.Macro.Icon.Split(";")
                RibbonControl.IconDLL = parts(0).Substring(23)
                RibbonControl.SmallIconName = parts(1).Substring(10)
            ElseIf menuMacro.Macro.Icon.IsNumeric Then
                RibbonControl.SmallIconName = $"/CynoDor.Management;component/Images/IconChooser/{menuMacro.Macro.Icon}.png"
            Else
                RibbonControl.SmallIconName = menuMacro.Macro.Icon.Replace("/", "\")
                If RibbonControl.SmallIconName.StartsWith("\") Then RibbonControl.SmallIconName = RibbonControl.SmallIconName.Substring(1)
                RibbonControl.IconDLL = ""
            End If
            RibbonControl.LargeIconName = RibbonControl.SmallIconName
        End If

        ParentControlName = parentName
        ' Without an explicit parent, a macro's own ParentRibbonControl wins with a TabDeveloper
        ' prefix, else the group's tab name is used when a group is set; e.g. ParentRibbonControl
        ' X gives TabDeveloperX.
        If String.IsNullOrEmpty(parentName) Then
            If Not menuMacro.Group.IsNull AndAlso menuMacro.Macro.ParentRibbonControl.IsNullOrEmpty Then
                ParentControlName = menuMacro.Group.GetRibbonTabName()
            End If
            If Not menuMacro.Macro.ParentRibbonControl.IsNullOrEmpty Then ParentControlName = $"TabDeveloper{menuMacro.Macro.ParentRibbonControl}"
        End If

        ' When the parent was derived rather than passed in, the given index is replaced by 99;
        ' with an explicit parent, or when none could be derived, ind is kept.
        If parentName <> ParentControlName Then ind = 99
        RibbonControl.Index = ind

    End Sub

    Private Function GetTooltipDescription() As String
        Return CurrentMacro.MacroType.GetEnumDescription()
    End Function

    ''' <summary>
    ''' Report and types without a case give Nothing as tooltip text.
    ''' </summary>
    Private Function GetTooltipText() As String
        Select Case CurrentMacro.MacroType
            Case MacroTypeEnum.Report
            Case MacroTypeEnum.Suche : Return $"Führt die Suche {CurrentMacro.Name} aus."
            Case MacroTypeEnum.Macro : Return $"Führt das Macro {CurrentMacro.Name} aus."
            Case MacroTypeEnum.Thematische_Karte : Return $"Fügt die thematische Karte {CurrentMacro.Name} der aktuellen Karte hinzu."
            Case MacroTypeEnum.Kartenansicht : Return "Ändert die Ansicht der aktuellen Karte"
        End Select
        Return Nothing
    End Function

    Private Function GetTooltipDisabledText() As String
        ' Only the map requirement has a disabled text; None gives Nothing.
        Dim frontWindOw As Control.FrontWindowEnum = GetRequiresFrontWindow()
        Select Case frontWindOw
            Case Control.FrontWindowEnum.Map : Return "Es wird ein aktives Kartenfenster benötigt."
        End Select
        Return Nothing
    End Function

    Private Function GetRequiresFrontWindow() As Control.FrontWindowEnum
        ' These four types need an active map window; Analysis and all others need none.
        Select Case CurrentMacro.MacroType
            Case MacroTypeEnum.Thematische_Karte, MacroTypeEnum.Sonstiges, MacroTypeEnum.Kartenansicht, MacroTypeEnum.Kartenmacro
                Return Control.FrontWindowEnum.Map
            Case MacroTypeEnum.Analysis
        End Select
        Return Control.FrontWindowEnum.None
    End Function

    Private Function GetMacroHelpId() As Integer
        ' Each listed macro type maps to its own help ID; types without a case get 0.
        Select Case CurrentMacro.MacroType
            Case MacroTypeEnum.Macro : Return 20009
            Case MacroTypeEnum.Suche : Return 20040
            Case MacroTypeEnum.Analysis : Return 20010
            Case MacroTypeEnum.Kartenansicht : Return 20014
            Case MacroTypeEnum.Report : Return 20006
            Case MacroTypeEnum.Kartenmacro : Return 20008
            Case MacroTypeEnum.Thematische_Karte : Return 20015
            Case MacroTypeEnum.Fensteranordnung : Return 20007
            Case Else
                Return 0
        End Select
    End Function

End Class
End Namespace
