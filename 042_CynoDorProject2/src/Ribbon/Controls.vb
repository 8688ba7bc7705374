' Builds ribbon button definitions for developer search, statistic and theme-dialog commands.
' Every builder starts from GetDeveloperControl and then sets a name, caption, small-button icons,
' the handler name in Calling, and a comma-separated parameter string. Names combine the parent
' name, the application name, the kind of command and the table, which keeps buttons for different
' tables apart. The builders that depend on a link return Nothing when no link is found, so
' callers must check for Nothing.
Imports CynoDor.Gis.MapInfo64.Serializer
Imports CynoDor.Project.Management.[Shared]
Imports ProjectManagementData = CynoDor.Project.ManagementData

Namespace Ribbon
Public Class Controls

    ''' <summary>
    ''' The index is passed to the serializer's GetButton, and every control built in this class
    ''' gets the tooltip "Developer".
    ''' </summary>
    Public Shared Function GetDeveloperControl(index As Integer) As Control
        Dim ctrl As Control = Global.CynoDor.Gis.MapInfo64.Serializer.Controls.GetButton(index)
        ctrl.ToolTipDescription = "Developer"
        Return ctrl
    End Function

    ''' <summary>
    ''' For example, parent "Tab", application "App" and table "Roads" give the name
    ''' "TabAppSearchRoads".
    ''' </summary>
    Public Shared Function GetDeveloperSearchControl(parentName As String, index As Integer, tblName As String, gcf As Gcf) As Control
        Dim ctrl As Control = GetDeveloperControl(index)

        ctrl.Name = String.Format("{0}{1}Search{2}", parentName, gcf.ApplicationName, tblName)
        ctrl.Caption = tblName
        ctrl.IsLarge = False
        ctrl.IconDLL = ""
        ctrl.SmallIconName = "Icons\Search16x16.png"
        ctrl.LargeIconName = "Icons\Search32x32.png"
        ctrl.Calling = "NativeSearch"
        ' Positional parameters: the unquoted application name, then five values passed through
        ' Quote with double-quote delimiters: empty, empty, the table, empty, and "JOIN".
        ctrl.CallingParameters = String.Format("{0},{1},{2},{3},{4},{5}",
                                               gcf.ApplicationName,
                                               "".Quote("""", """"),
                                               "".Quote("""", """"),
                                               tblName.Quote("""", """"), ' Tabelle
                                               "".Quote("""", """"),
                                               "JOIN".Quote("""", """")  ' Joinart
                                               )
        Return ctrl
    End Function

    ''' <summary>
    ''' Returns Nothing when GetLinks gives Nothing or an empty list; otherwise only the first link
    ''' is used.
    ''' </summary>
    Public Shared Function GetDeveloperSearchControl(parentName As String, index As Integer, dlgInfo As ProjectManagementData.Config.GcfDialogInfo, gcf As Gcf) As Control
        Dim links As List(Of ProjectManagementData.Config.GcfLinkInfo) = gcf.GetLinks(dlgInfo.Tabelle)?.ToList
        If ObjectExtensions.IsNull(links) Then
            Return Nothing
        End If
        Dim link As ProjectManagementData.Config.GcfLinkInfo = links.FirstOrDefault
        If ObjectExtensions.IsNull(link) Then
            Return Nothing
        End If
        ' The table-based overload supplies the name, caption and icons, and only
        ' CallingParameters is replaced, using the link's two tables and two link fields.
        Dim ctrl As Control = GetDeveloperSearchControl(parentName, index, dlgInfo.Tabelle, gcf)

        ctrl.CallingParameters = String.Format("{0},{1},{2},{3},{4},{5}",
                                               gcf.ApplicationName,
                                               link.Tab1.Quote("""", """"),
                                               link.Link1.Quote("""", """"),
                                               link.Tab2.Quote("""", """"),
                                               link.Link2.Quote("""", """"),
                                               "JOIN".Quote("""", """")
                                               )
        Return ctrl

    End Function

    ''' <summary>
    ''' Unlike search, the link here is looked up by dialog ID rather than by table.
    ''' </summary>
    Public Shared Function GetDeveloperStatisticControl(parentName As String, index As Integer, dlgInfo As ProjectManagementData.Config.GcfDialogInfo, gcf As Gcf) As Control
        Dim tblName As String = dlgInfo.Tabelle

        Dim link As ProjectManagementData.Config.GcfLinkInfo = gcf.GetLink(dlgInfo.ID)
        If ObjectExtensions.IsNull(link) Then
            Return Nothing
        End If
        Dim ctrl As Control = GetDeveloperControl(index)
        ' For example, Tab1 "Parcel" and Tab2 "Parcel_Owner" give "Parcel mit Owner", and equal
        ' tables give just "Parcel". Replace removes every "Parcel_" found in Tab2.
        Dim linkName As String = If(link.Tab1 = link.Tab2, link.Tab1, String.Format("{0} mit {1}", link.Tab1, link.Tab2.Replace(String.Format("{0}_", link.Tab1), "")))

        ' The name uses the dialog's table, not the link tables.
        ctrl.Name = String.Format("{0}{1}Statistic{2}", parentName, gcf.ApplicationName, tblName)
        ctrl.Caption = linkName
        ctrl.IsLarge = False
        ctrl.IconDLL = ""
        ctrl.SmallIconName = "Icons\Statistic16x16.png"
        ctrl.LargeIconName = "Icons\Statistic32x32.png"
        ctrl.Calling = "NativeStatistic"
        ctrl.CallingParameters = String.Format("{0},{1},{2},{3},{4},{5}",
                                               gcf.ApplicationName,
                                               link.Tab1.Quote("""", """"),
                                               link.Link1.Quote("""", """"),
                                               link.Tab2.Quote("""", """"),
                                               link.Link2.Quote("""", """"),
                                               "JOIN".Quote("""", """")
                                               )
        Return ctrl
    End Function

    ''' <summary>
    ''' The caption gets " (Dialog)" appended. There are three parameters: here the application name
    ''' is quoted too, followed by the table and "ByColList".
    ''' </summary>
    Public Shared Function GetDeveloperThemeControl(parentName As String, index As Integer, tblName As String, gcf As Gcf) As Control
        Dim ctrl As Control = GetDeveloperControl(index)

        ctrl.Name = String.Format("{0}{1}Theme{2}", parentName, gcf.ApplicationName, tblName)
        ctrl.Caption = String.Format("{0} (Dialog)", tblName)
        ctrl.IsLarge = False
        ctrl.IconDLL = ""
        ctrl.SmallIconName = "Icons\ThemeDialog16x16.png"
        ctrl.LargeIconName = "Icons\ThemeDialog32x32.png"
        ctrl.Calling = "NativeTheme"
        ctrl.CallingParameters = String.Format("{0},{1},{2}",
                                               gcf.ApplicationName.Quote("""", """"),
                                               tblName.Quote("""", """"),
                                               "ByColList".Quote("""", """")
                                               )
        Return ctrl
    End Function

End Class
End Namespace
