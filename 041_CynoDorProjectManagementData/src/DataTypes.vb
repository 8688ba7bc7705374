''' <summary>
''' Groups compile-time string constants for group and user names, INI sections and keys, window
''' titles, file endings, application names and composite format strings. Several are composed from
''' others: StyleFileNameEndingContainsV is "_Styles_V", StyleFileNames is "_Styles." and
''' AppNameAlkAlb is "ALK_ALB". The date formats are placeholders such as "{0:d}" for String.Format.
''' Const values are copied into callers at compile time, so changing one needs a rebuild of
''' dependent assemblies.
''' </summary>
Public Class DataTypes
  Public Const GroupNameAdmins As String = "Administratoren"
  Public Const GroupNameEveryone As String = "Jeder"
  Public Const UserNameAdmin As String = "Administrator"
  Public Const WindowWorkbookName As String = "workbook"
  Public Const ApplicationPath As String = "Programmpfad"
  Public Const IniSectionAllgemein As String = "Allgemein"
  Public Const IniKeyMiVersion As String = "MIVersion"
  Public Const IniKeySessionId As String = "SessionId"
  Public Const IniKeyPersistSessionId As String = "PersistSessionId"
  Public Const DefaultCollectionName As String = "Standard"
  Public Const MainWindowTitle As String = "Hauptfenster"
  Public Const GeomColumnAlias As String = "OBJECT"
  Public Const ExportFileType As String = ".geozip"
  Public Const StyleFileNameEnding As String = "_Styles"
  Public Const StyleFileNameEndingContainsV As String = StyleFileNameEnding & "_V"
  Public Const StyleFileNames As String = StyleFileNameEnding & "."
  Public Const AppNameCynodor As String = "CynoDor"
  Public Const AppNameAlkis As String = "ALKIS"
  Public Const AppNameAlkAlb As String = "ALK" & "_" & "ALB"
  ''' <summary>
  ''' Concatenated, so this is "CynoDor_City" and the next one is "CynoDor_City_F".
  ''' </summary>
  Public Const AppNameCynodorCity As String = AppNameCynodor & "_" & "City"
  Public Const AppNameCynodorCityFloating As String = AppNameCynodorCity & "_" & "F"
  Public Const DefaultDateFormat As String = "{0:d}"
  Public Const DefaultDateTimeFormat As String = "{0:G}"

End Class
