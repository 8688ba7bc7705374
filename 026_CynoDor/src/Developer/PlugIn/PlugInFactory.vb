Imports System.Reflection
Imports CynoDor.Shared

Namespace Developer.PlugIn
''' <summary>
''' Creates the plug-in for one KarteiBL. PlugInObj stays Nothing until InitializePlugIn runs, and
''' is never Nothing afterwards, even when that call throws.
''' </summary>
Friend Class PlugInFactory
    Private _plugInObj As Contracts.Developer.PlugIn.IPlugIn = Nothing

    Private ReadOnly _karteiBL As KarteiBL

    Friend Sub New(bl As KarteiBL)
        _karteiBL = bl
    End Sub

    Friend ReadOnly Property PlugInObj As Contracts.Developer.PlugIn.IPlugIn
        Get
            Return _plugInObj
        End Get
    End Property


    Friend Sub InitializePlugIn(plugInName As String)
        Try
            ' Names ending in ".dll" (any case) load from a file in the same folder as the Gcf
            ' file. All other names come from the built-in list through GetPlugIn.
            If plugInName.EndsWithIC(".dll") Then

                Dim project As String = _karteiBL.Gcf.Path
                Dim fi As New System.IO.FileInfo(project)
                Dim mFileName As String = IO.Path.Combine(fi.DirectoryName, plugInName)

                If System.IO.File.Exists(mFileName) Then
                    Dim plgIn = PluginServices.FindPlugin(mFileName, "IPlugIn")
                    ' FindPlugin returns a structure with AssemblyPath Nothing when loading fails
                    ' or no type matches. _plugInObj then stays Nothing.
                    If Not plgIn.AssemblyPath Is Nothing Then _plugInObj = CType(PluginServices.CreateInstance(plgIn), Contracts.Developer.PlugIn.IPlugIn)
                Else
                    ' The Finally block still installs DummyPlugIn before this exception reaches
                    ' the caller.
                    Throw New System.IO.FileNotFoundException(String.Format(Resources.Resources.ERR_0003, mFileName))
                End If

                ' Reached only when the file exists but no instance could be created.
                If _plugInObj Is Nothing Then
                    Dim gisApp = ApplicationInfoDev.GetInfo.Gis.GisApplication

                    ' This is Version/10 with real division, the version read without its dot
                    ' whatever the culture. Version "11.0" gives 11 and passes; "10.5" gives 10.5
                    ' and fails.
                    If gisApp.GisType = Contracts.Gis.IGis.GisType.MapInfo AndAlso ((CInt(gisApp.Version.Replace(".", "")) * 10) / 100) >= 11 Then
                        ' #### erzeuge config-Datei
                        Dim gis = DirectCast(gisApp, Gis.MapInfo.Application)
                        Dim appPath As String = gis.ApplicationPath

                        Dim gisConfigFile As String = If(gisApp.Name.ContainsIC("runtime"), "MapInfor.exe.config", "MapInfow.exe.config")

                        gisConfigFile = IO.Path.Combine(appPath, gisConfigFile)
                        ' The copy from ClientSetup is tried only when the config file is missing,
                        ' so File.Copy never has to overwrite.
                        If Not IO.File.Exists(gisConfigFile) Then
                            Try
                                Dim tmpConfigFile = IO.Path.Combine(IO.Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "ClientSetup"), IO.Path.GetFileName(gisConfigFile))
                                If IO.File.Exists(tmpConfigFile) Then
                                    IO.File.Copy(tmpConfigFile, gisConfigFile)
                                    ' The Catch below lets this warning pass, so the user is told
                                    ' to restart; only a failed copy is written to the protocol.
                                    Throw New [Error].WarningException($"PlugIns können nicht vom Netzwerk geladen werden.{Environment.NewLine}Die MapInfo-Installation wurde repariert. Bitte starten Sie CynoDor neu")
                                End If
                            Catch ex As Exception When Not TypeOf ex Is [Error].WarningException
                                ApplicationInfoDev.GetInfo.Protocol.Write(ex)
                            End Try
                        End If

                        ' The file is still missing here when ClientSetup holds no copy or the
                        ' copy failed.
                        If Not IO.File.Exists(gisConfigFile) Then Throw New [Error].WarningException($"PlugIns können nicht vom Netzwerk geladen werden.{Environment.NewLine}Bitte kopieren Sie die Datei [{IO.Path.GetFileName(gisConfigFile)}] aus dem ClientSetup-Verzeichnis in Ihr MapInfo-Verzeichnis und starten Sie CynoDor neu.")

                    End If

                    ' Every failed load ends here, whatever the GIS. The message names the file
                    ' and the full name, with version, of the assembly that defines IPlugIn.
                    Dim assemblyBase = System.Reflection.Assembly.GetAssembly(GetType(Contracts.Developer.PlugIn.IPlugIn))
                    Throw New [Error].WarningException(String.Format(Resources.Resources.WRN_0001, Environment.NewLine, mFileName, assemblyBase.FullName))
                End If
            Else
                _plugInObj = ApplicationInfoDev.GetInfoDev.GetPlugIn(plugInName)
            End If
        Finally
            ' Runs on success and on exception, so later calls never meet Nothing.
            If _plugInObj Is Nothing Then
                _plugInObj = New DummyPlugIn
            End If

            ' An exception thrown here replaces any exception already on its way out.
            _plugInObj.InitializeKarteiBl(_karteiBL)
        End Try


    End Sub

    ''' <summary>
    ''' Requires InitializePlugIn to have run first.
    ''' </summary>
    Public Sub ExecutePlugInFunction(functionName As String)
        PlugInObj.ExecuteFunction(functionName)
    End Sub


End Class

Friend Class PluginServices

    ''' <summary>
    ''' try to find the type FullName implementing the
    ''' Interface into the given assembly
    ''' </summary>
    ''' <param name="sPathDll">The path of the assembly to look into</param>
    ''' <param name="sInterface">The interface to look for</param>
    ''' <returns>The type FullName of the class implementing the interface</returns>
    ''' <remarks></remarks>
    Public Shared Function FindPlugin(sPathDll As String, sInterface As String) As AvailablePlugin
        Dim ReturnPlugin As AvailablePlugin = Nothing
        Try
            ' This method never throws. Every failure is logged and gives the default structure.
            Dim oAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(sPathDll)
            ReturnPlugin = ExamineAssembly(oAssembly, sInterface)
        Catch ex As System.Reflection.ReflectionTypeLoadException
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
            ' LoaderExceptions holds one cause for each type that could not load.
            For Each oException As Exception In ex.LoaderExceptions
                ApplicationInfoDev.GetInfo.Protocol.Write(oException)
            Next
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
        End Try
        Return ReturnPlugin
    End Function

    ''' <summary>
    ''' try to find the type FullName implementing the
    ''' Interface into the given assembly
    ''' </summary>
    ''' <param name="objDLL">The assembly to look into</param>
    ''' <param name="sInterface">The interface to look for</param>
    ''' <returns>The type FullName of the class implementing the interface</returns>
    ''' <remarks></remarks>
    Private Shared Function ExamineAssembly(objDLL As System.Reflection.Assembly, sInterface As String) As AvailablePlugin

        Dim objPlugin As Type
        Dim objInterface As Type
        ' The first matching type in GetTypes order is used, and any others are ignored.
        For Each objPlugin In objDLL.GetTypes()
            If objPlugin.IsPublic Then
                If Not ((objPlugin.Attributes And System.Reflection.TypeAttributes.Abstract) = System.Reflection.TypeAttributes.Abstract) Then
                    ' Matches the interface by name, ignoring case, not by type identity.
                    objInterface = objPlugin.GetInterface(sInterface, True)
                    If objInterface IsNot Nothing Then
                        Dim ReturnPlugin As AvailablePlugin
                        With ReturnPlugin
                            .AssemblyPath = objDLL.Location
                            .ClassName = objPlugin.FullName
                        End With
                        Return ReturnPlugin
                    End If
                End If
            End If
        Next objPlugin
        ' For this structure, Nothing means both fields are Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Structure defining a plugin in an assembly
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure AvailablePlugin
        Dim AssemblyPath As String
        Dim ClassName As String
    End Structure

    ''' <summary>
    ''' Create an instance of the plugin and return it as a base
    ''' object.
    ''' </summary>
    ''' <param name="plugin">The plugin to be instantiated</param>
    Public Shared Function CreateInstance(plugin As AvailablePlugin) As Object
        Dim obj As Object
        Try
            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(plugin.AssemblyPath)
            ' Needs a public parameterless constructor. Any failure returns Nothing and is not
            ' logged.
            obj = assembly.CreateInstance(plugin.ClassName)
        Catch ex As Exception
            Return Nothing
        End Try
        Return obj
    End Function
End Class

End Namespace
