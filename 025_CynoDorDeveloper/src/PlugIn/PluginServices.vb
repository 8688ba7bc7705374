Imports System.Reflection
Imports CynoDor.Contracts.Developer.PlugIn

Namespace PlugIn
''' <summary>
''' Stellt Dienste bereit, um mit Plugins zu arbeiten.
''' </summary>
Friend Class PluginServices

#Region "Public Functions"
    ''' <summary>
    ''' Stellt fest, ob die angegebene Assembly "sPathDll" eine Klasse enthält, die die angegebene Schnittstelle "sInterface" unterstützt.
    ''' </summary>
    ''' <param name="sPathDll">Vollständiger Pfad der zu prüfenden Dll</param>
    ''' <param name="sInterface">NAme der Schnittstelle</param>
    ''' <returns>Wenn die Prüfung erfolgreich war, enthält der Rückgabewert alle für das Plugin nötigen Informationen</returns>
    Public Shared Function FindPlugin(ByVal sPathDll As String, ByVal sInterface As String) As AvailablePlugin
        ' On any load failure, this default is returned, with AssemblyPath and ClassName both
        ' Nothing.
        Dim oAP As New AvailablePlugin
        Try

            Dim objDLL = System.Reflection.Assembly.LoadFrom(sPathDll)
            oAP = ExamineAssembly(objDLL, sInterface)
        Catch rx As ReflectionTypeLoadException
            ' The outer exception does not say which types failed, so each loader exception is
            ' logged on its own.
            Globals.Info.Protocol.Write(rx) ' Alles wegschreiben, um welche Klasse es bei XtraReports geht
            For Each loaderException In rx.LoaderExceptions
                Globals.Info.Protocol.Write(loaderException)
            Next

        Catch ex As Exception
            Globals.Info.Protocol.Write(ex)
        End Try
        Return oAP
    End Function

    Public Structure AvailablePlugin
        Dim AssemblyPath As String
        Dim ClassName As String
    End Structure

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Stellt fest, ob die angegebene Assembly eine Klasse enthält, die die angegebene Schnittstelle unterstützt.
    ''' </summary>
    ''' <param name="objDLL">Die zu prüfende Assembly</param>
    ''' <param name="sInterface">Die gesuchte Schnittstelle</param>
    ''' <returns>Wenn die Prüfung erfolgreich war, enthält der Rückgabewert alle für das Plugin nötigen Informationen</returns>
    Private Shared Function ExamineAssembly(ByVal objDLL As Assembly, ByVal sInterface As String) As AvailablePlugin
        ' Returns only the first matching type, in the order GetTypes yields them.
        For Each o As Type In objDLL.GetTypes
            If o.IsPublic Then
                If Not ((o.Attributes And TypeAttributes.Abstract) = TypeAttributes.Abstract) Then
                    ' The interface is matched by name, ignoring case, not by type identity.
                    Dim myInterface As Type = o.GetInterface(sInterface, True)
                    If (Not (myInterface Is Nothing)) Then
                        Return New AvailablePlugin() With {.AssemblyPath = objDLL.Location, _
                                                           .ClassName = o.FullName}
                    End If
                End If
            End If
        Next

        ' For this structure, Nothing yields a value whose fields are both Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Any failure returns Nothing. So does a class name the assembly cannot resolve.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal plugin As AvailablePlugin) As Object
        Dim obj As Object
        Try
            Dim objDLL = System.Reflection.Assembly.LoadFrom(plugin.AssemblyPath)
            obj = objDLL.CreateInstance(plugin.ClassName)
        Catch ex As Exception
            Return Nothing
        End Try
        Return obj
    End Function
#End Region

End Class
End Namespace
