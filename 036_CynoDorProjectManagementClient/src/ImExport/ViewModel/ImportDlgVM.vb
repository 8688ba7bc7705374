Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.SharedUI.ViewModel

Namespace ImExport.ViewModel
  ''' <summary>
  ''' View model of the import dialog: the choices of the ImportDataInitializer over the package
  ''' (group, macros, config, data and their target paths); Confirm hands them to the ImportSettings.
  ''' </summary>
  Public Class ImportDlgVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Asks for a new file path (FilePathVI) or database path the package needs.
    ''' </summary>
    Public Event OpenDialog(ByRef model As ViewModelBase, ByRef result As Boolean)

    Public Sub New(settings As ImportSettings, importer As Importer)
      Me.Settings = settings
      Me.Importer = importer
      If importer IsNot Nothing Then Initializer = New ImportDataInitializer(importer)
    End Sub

    Public ReadOnly Property Settings As ImportSettings
    Public ReadOnly Property Importer As Importer
    Public ReadOnly Property Initializer As ImportDataInitializer

    ''' <summary>
    ''' Takes the chosen parts and paths into the import settings.
    ''' </summary>
    Public Sub Confirm()
      If Settings Is Nothing OrElse Initializer Is Nothing Then Return
      Settings.DoImExportGroup = Initializer.DoImportGroup
      Settings.DoImExportMacros = Initializer.DoImportDbMacros
      Settings.DoImExportFileMacros = Initializer.DoImportFileMacros
      Settings.DoImExportConfig = Initializer.DoImportConfig
      Settings.DoImExportData = Initializer.DoImportData
      Settings.DataFilePath = Initializer.FilePath
      Settings.MacroFilePath = Initializer.MacroFilepath
      Settings.DatabasePath = Initializer.DbPath
      If Not String.IsNullOrEmpty(Initializer.ImportZipPassword) Then Settings.ImportZipPassword = Initializer.ImportZipPassword
    End Sub

    ''' <summary>
    ''' Nothing is imported: every part is switched off.
    ''' </summary>
    Public Sub Cancel()
      If Settings Is Nothing Then Return
      Settings.DoImExportGroup = False
      Settings.DoImExportMacros = False
      Settings.DoImExportFileMacros = False
      Settings.DoImExportConfig = False
      Settings.DoImExportData = False
    End Sub

    Public Function RequestPath(model As ViewModelBase) As Boolean
      Dim result As Boolean
      RaiseEvent OpenDialog(model, result)
      Return result
    End Function

  End Class
End Namespace
