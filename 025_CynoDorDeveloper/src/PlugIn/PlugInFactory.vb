' Resolves a plug-in name to an IPlugIn instance. Names ending in ".dll" are loaded by reflection
' from the folder of the Gcf file through PluginServices. Any other name comes from
' Globals.Info.GetPlugIn. When a DLL yields no plug-in, the code first checks a MapInfo 11+ config
' file, which it may restore, and then raises a warning. A Finally block installs DummyPlugIn in
' place of a missing plug-in and hands the KarteiBL to the result even while an exception
' propagates. Call InitializePlugIn before ExecutePlugInFunction.
Imports System.IO
Imports CynoDor.Shared.Error
Imports CynoDor.Contracts.Developer.PlugIn
Imports CynoDor.Contracts.Gis
Imports CynoDor.Res

Namespace PlugIn
''' <summary>
''' Instanziiert das jeweilige PlugIn
''' </summary>
Friend Class PlugInFactory

#Region "Private Fields"
    ''' <summary>
    ''' Nothing until InitializePlugIn runs. After that the Finally block keeps it non-Nothing.
    ''' </summary>
    Dim _plugInObj As IPlugIn = Nothing
    Private ReadOnly _karteiBL As KarteiBL
#End Region

    Friend Sub New(ByVal bl As KarteiBL)
        _karteiBL = bl
    End Sub

#Region "Properties"

#Region "Get"
    Friend ReadOnly Property PlugInObj() As IPlugIn
        Get
            Return _plugInObj
        End Get
    End Property
#End Region

#End Region

#Region "Methoden"

    Friend Sub InitializePlugIn(ByVal plugInName As String)
        Try
            If plugInName.EndsWithIC(".dll") Then
                ' Gcf.Path is a file path; the DLL is looked for in the same folder. Example: Gcf
                ' C:\k\card.gcf and name "Alkis.dll" give C:\k\Alkis.dll.
                Dim dllPath As String = _karteiBL.Gcf.Path
                Dim fiDll As FileInfo = New FileInfo(dllPath)

                dllPath = Path.Combine(fiDll.DirectoryName, plugInName)
                If Not File.Exists(dllPath) Then
                    Throw New FileNotFoundException(String.Format(Resources.Resources.ERR_0003, dllPath))
                End If

                Dim p As PluginServices.AvailablePlugin = PluginServices.FindPlugin(dllPath, "IPlugIn")
                ' FindPlugin returns an empty AvailablePlugin when loading fails or no public
                ' non-abstract type implements IPlugIn. In that case, or when CreateInstance
                ' returns Nothing, _plugInObj stays Nothing.
                If p.AssemblyPath IsNot Nothing Then _plugInObj = DirectCast(PluginServices.CreateInstance(p), IPlugIn)

                If _plugInObj Is Nothing Then
                    Dim appGis As IGisApplication = Globals.info.AppGis
                    ' True for versions of 11.0 and above: "11.0" without its dot is 110, and
                    ' 110 × 10 / 100 = 11, whatever the culture.
                    If CInt(appGis.Version.Replace(".", "")) * 10 / 100 >= 11 Then
                        Dim mapApp As Gis.MapInfo.Application = CType(appGis, Gis.MapInfo.Application)
                        Dim configFile As String = mapApp.ApplicationPath
                        ' The runtime edition reads MapInfor.exe.config, the full edition
                        ' MapInfow.exe.config; both live in the MapInfo application folder.
                        Dim localCfg As String = If(appGis.Name.ContainsIC("runtime"), "MapInfor.exe.config", "MapInfow.exe.config")
                        localCfg = Path.Combine(configFile, localCfg)

                        ' If the config file is missing, it is copied from the ClientSetup folder
                        ' when that folder has it, and the user is told to restart. A failed copy
                        ' is only logged.
                        If Not File.Exists(localCfg) Then
                            Try
                                Dim setupCfgFile = Path.Combine(Path.Combine(Globals.Info.AppPath, "ClientSetup"), Path.GetFileName(localCfg))
                                If File.Exists(setupCfgFile) Then
                                    File.Copy(setupCfgFile, localCfg)
                                    Throw New WarningException(String.Format("PlugIns können nicht vom Netzwerk geladen werden.{0}" &
                                                                             "Die MapInfo-Installation wurde repariert. Bitte starten Sie CynoDor neu",
                                                                             Environment.NewLine))
                                End If
                            Catch ex As Exception When Not TypeOf ex Is WarningException
                                Globals.Info.Protocol.Write(ex)
                            End Try
                        End If

                        ' Reached only when no copy happened, because a successful copy already
                        ' threw the restart warning above.
                        If Not File.Exists(localCfg) Then
                            Throw New WarningException(String.Format("PlugIns können nicht vom Netzwerk geladen werden.{0}" &
                                                                     "Bitte kopieren Sie die Datei [{1}] aus dem ClientSetup-Verzeichnis in Ihr MapInfo-Verzeichnis und starten Sie CynoDor neu.",
                                                                                     Environment.NewLine,
                                                                                     Path.GetFileName(localCfg)))
                        End If

                    End If
                    ' Without a config problem, the warning names the DLL path and the full name
                    ' of the assembly defining IPlugIn.
                    Dim assembly = System.Reflection.Assembly.GetAssembly(GetType(IPlugIn))
                    Throw New WarningException(String.Format(Resources.Resources.WRN_0001, Environment.NewLine, dllPath, assembly.FullName))
                End If
            Else
                ' Names without ".dll" are resolved by the application, not loaded from disk.
                _plugInObj = Globals.Info.GetPlugIn(plugInName)
            End If
        Finally
            ' Also runs after the warnings above, so the card always ends up with a plug-in that
            ' knows its KarteiBL.
            If _plugInObj Is Nothing Then _plugInObj = New DummyPlugIn
            _plugInObj.InitializeKarteiBl(_karteiBL)
        End Try
    End Sub

    ''' <summary>
    ''' Needs a prior InitializePlugIn; before that PlugInObj is Nothing.
    ''' </summary>
    Public Sub ExecutePlugInFunction(ByVal functionName As String)
        PlugInObj.ExecuteFunction(functionName)
    End Sub

#End Region

End Class
End Namespace
