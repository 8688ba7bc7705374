' Base class for update configuration. It loads one CommonConfig in its constructor and exposes
' that object's settings as write-through instance properties. It derives package file names from
' the QualifiedFileName format and icon paths from IconPath. It finds components by name or by the
' prefix of a stored version key. Each derived class supplies the fallback defaults through
' GetDefaultCommonConfig.
Imports CynoDor.Contracts.Update.Model
Imports System.IO
Imports System.Collections.ObjectModel

Namespace Update.Config
Public MustInherit Class ConfigBase

    ''' <summary>
    ''' Runs only when neither the file nor ConfigBytes is available. It is called during the base
    ''' constructor, before the derived constructor body runs.
    ''' </summary>
    Protected MustOverride Function GetDefaultCommonConfig() As CommonConfig
    Protected Property Common As CommonConfig
    Public Sub New()
      ' The delegate binds to the derived override, so any derived class's defaults replace the
      ' built-in ones.
      Common = CommonConfig.Deserialize(CommonConfig.ConfigFile, AddressOf GetDefaultCommonConfig)
    End Sub

    ''' <summary>
    ''' This and the following properties read and write the loaded Common object directly. Setters
    ''' change only the in-memory configuration.
    ''' </summary>
    Public Property UpdateFilesFolder As String
      Get
        Return Common.UpdateFilesFolder
      End Get
      Set(value As String)
        Common.UpdateFilesFolder = value
      End Set
    End Property

    Public Property UpdateMetaInfoFolder As String
      Get
        Return Common.UpdateMetaInfoFolder
      End Get
      Set(value As String)
        Common.UpdateMetaInfoFolder = value
      End Set
    End Property

    Public Property ZipFileBaseName As String
      Get
        Return Common.ZipFileBaseName
      End Get
      Set(value As String)
        Common.ZipFileBaseName = value
      End Set
    End Property

    Public Property QualifiedFileName As String
      Get
        Return Common.QualifiedFileName
      End Get
      Set(value As String)
        Common.QualifiedFileName = value
      End Set
    End Property

    Public Property Components As ObservableCollection(Of ComponentConfig)
      Get
        Return Common.Components
      End Get
      Set(value As ObservableCollection(Of ComponentConfig))
        Common.Components = value
      End Set
    End Property

    Public Property IconPath As String
      Get
        Return Common.IconPath
      End Get
      Set(value As String)
        Common.IconPath = value
      End Set
    End Property

    Public Function GetFolder(componentName As String) As String
      ' An unknown name makes GetComponentByName return Nothing, so reading Folder throws
      ' NullReferenceException.
      Return Common.GetComponentByName(componentName).Folder
    End Function
    Public Function GetComponentByName(name As String) As ComponentConfig
      Return Common.GetComponentByName(name)
    End Function

    Public Function GetComponentByDbVersionPrefix(key As String) As ComponentConfig
      ' The match is case-insensitive and in list order, and entries with a Nothing prefix are
      ' skipped. For example, "dbupdate 7.1" (GetDbVersionKey joins prefix, space and version)
      ' matches the first "DBUpdate" component. First throws InvalidOperationException when
      ' nothing matches.
      Return Common.Components.Where(Function(c) c.DbVersionPrefix IsNot Nothing AndAlso key.StartsWith(c.DbVersionPrefix, StringComparison.CurrentCultureIgnoreCase)).First
    End Function

    Public Function GetFullyQualifiedFileName(filePath As String,
                                              baseFileName As String,
                                              appName As String,
                                              appComponentName As String,
                                              installedVersion As String,
                                              targetVersion As String,
                                              extension As String) As String
      Dim name As String
      ' In VB, a String compared with Nothing is also equal for "", so an empty component name
      ' takes this branch.
      If appComponentName = Nothing Then
        name = baseFileName + appName
      Else
        ' For example, "Update", "Project" and "Customer" give "UpdateProject.Customer". The
        ' default format then yields "UpdateProject.Customer_1.0To2.0.zip".
        name = String.Format("{0}{1}.{2}", baseFileName, appName, appComponentName)
      End If
      Dim qualifiedName = String.Format(QualifiedFileName, name, installedVersion, targetVersion, extension)

      ' Without a folder, only the bare file name is returned, with no leading separator.
      If String.IsNullOrEmpty(filePath) Then
        Return qualifiedName
      End If
      Return Path.Combine(filePath, qualifiedName)
    End Function
    Public Function GetFullyQualifiedFileName(filePath As String,
                                              baseFileName As String,
                                              appName As String,
                                              customerId As Guid,
                                              installedVersion As String,
                                              targetVersion As String,
                                              extension As String) As String
      ' Guid.Empty becomes an empty string, so the String overload drops the component part of the
      ' name.
      Dim custId = If(customerId = Guid.Empty, String.Empty, customerId.ToString())
      Return GetFullyQualifiedFileName(filePath, baseFileName, appName, custId, installedVersion, targetVersion, extension)
    End Function

    Public Function GetAppComponentName() As String
      ' With the default list this is "Project 64". An empty list gives an empty string.
      If Components.Count > 0 Then
        Return Components.Item(0).Name
      End If
      Return String.Empty
    End Function

    Public Function GetIconSourcePath(componentName As String, Optional basePath As String = "") As String
      If String.IsNullOrEmpty(basePath) Then
        basePath = IconPath
      End If
      Dim sourcePath = String.Format("{0}/{1}", basePath, GetComponentByName(componentName).IconSource)
      ' ".png" is added only when IconSource has no extension: "CynoDor_16x16" gets the suffix,
      ' "compression.gif" is kept. An unknown component name throws.
      If String.IsNullOrEmpty(Path.GetExtension(sourcePath)) Then
        sourcePath &= ".png"
      End If
      Return sourcePath
    End Function
  End Class
End Namespace
