' Manages license records and the log of license use on top of a shared data context, plus a
' direct database connection used for deleting log rows. Stored licenses are read as AppLicense
' objects built from each row's ID and code, then filtered to the configured server and catalog
' and, when a name is given, to one application and its validity date. Borrowing and returning
' change the counts of a matched license and write its code back, saving at once. Adding licenses
' or log entries and deleting licenses only stage changes in the context until SaveChanges is
' called. Both the context and the connection are created on first use and kept for the life of
' the instance.
Imports CynoDor.Project.ManagementData

Namespace License
  Public Class LicenseDataBL
    Implements IDisposable

    ''' <summary>
    ''' Holds the data context once it has been obtained. Every query and change in this class goes
    ''' through it, so staged changes from different methods are saved together by one SaveChanges
    ''' call.
    ''' </summary>
    Private _objectContext As CynoDor_ProjektManagementDataStore

    ''' <summary>
    ''' modellorientierte Bl, Datencontriol
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property ObjectContext() As CynoDor_ProjektManagementDataStore
      Get
        ' On the first access the context is taken from ApplicationInfo. Later calls return that
        ' same instance.
        If ObjectExtensions.IsNull(_objectContext) Then
          _objectContext = ApplicationInfo.GetInfo.ProjektManagementDataStore
        End If

        Return _objectContext
      End Get
    End Property

    ''' <summary>
    ''' Holds the connection once it has been created. Only DeleteLicenseLog uses it, and it goes
    ''' around the data context.
    ''' </summary>
    Private _database As Db

    ''' <summary>
    ''' Geht auf die Oberfläche ADO.net likes
    ''' </summary>
    Private ReadOnly Property Database As Db
      Get
        If ObjectExtensions.IsNull(_database) Then
          _database = New Db(ApplicationInfo.GetInfo.CynoDorConfigConnectionInfo)
        End If

        Return _database
      End Get
    End Property

    ''' <summary>
    ''' Löscht alle Lizens-daten
    ''' </summary>
    Public Sub DeleteLicenses()
      ' ToList copies the set first, so DeleteObject does not change the collection while it is
      ' being looped over. The deletions are only staged and take effect with SaveChanges.
      For Each l As ManagementData.License In ObjectContext.License.ToList
        ObjectContext.DeleteObject(l)
      Next
    End Sub

    ''' <summary>
    ''' Hole die Lizens eines Programms
    ''' </summary>
    ''' <param name="appName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLicense(ByVal appName As String) As ManagementData.License
      ' Resolves the name through the validity rules of GetAppLicense(String). That call can throw
      ' for expired or invalid licenses, and it returns Nothing when the name is unknown.
      Dim app = GetAppLicense(appName)
      If Not app Is Nothing Then
        ' First throws if no License row has the matched LicenseID.
        Return (From l In ObjectContext.License
                Where l.LicenseID = app.LicenseID
                Select l).First
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Füge eine Lizens hinzu
    ''' </summary>
    ''' <param name="appName">AppName</param>
    ''' <param name="serverName">SeverName</param>
    ''' <param name="catalog">DatenBankName</param>
    ''' <param name="code">VerschlüsselterCode</param>
    ''' <param name="countFull">Anzahl der Lizenz</param>
    ''' <param name="countInfo">Anzahl der Info_Lizens (Lesen)</param>
    ''' <param name="validTo">auslaud</param>
    Public Sub AddLicense(appName As String, serverName As String, catalog As String, code As String, countFull As Integer, countInfo As Integer, validTo As Date?)
      ' A new Guid becomes the license ID. The AppLicense object gathers all the arguments, and
      ' only its ID and DecryptedCode are stored in the License row.
      Dim newAppLicense As New AppLicense(Guid.NewGuid, appName, serverName, catalog, code, countFull, countInfo, validTo)
      Dim newLicense = ManagementData.License.CreateLicense(newAppLicense.LicenseID, newAppLicense.DecryptedCode)
      ' Only staged; nothing is written until SaveChanges.
      Me.ObjectContext.AddToLicense(newLicense)
    End Sub

    ''' <summary>
    ''' Hole alle Lizens aus der DB
    ''' </summary>
    Private Function GetAllLicenses() As List(Of AppLicense)
      ' Only LicenseID and the stored Code are copied into each AppLicense. The filters elsewhere
      ' read ServerName, Catalog, AppName and ValidTo from these objects.
      Return (From l In ObjectContext.License
              Select New AppLicense With {.LicenseID = l.LicenseID, .DecryptedCode = l.Code}).ToList
    End Function

    ''' <summary>
    ''' Gibt alle Lizenz für  diese Applikation
    ''' </summary>
    Public Function GetAppLicense() As List(Of AppLicense)
      Dim licenses = GetAllLicenses()
      ' Comparisons ignore case: a license for server "SQL01" and catalog "Proj" matches a
      ' configuration of "sql01" and "proj".
      Return (From l In licenses
              Where (l.ServerName.ToLower = ApplicationInfo.GetInfo.DbConfig.Server.ToLower AndAlso l.Catalog.ToLower = ApplicationInfo.GetInfo.DbConfig.Database.ToLower)
              Select l).ToList
    End Function

    ''' <summary>
    ''' Hole die Lizens eines Programms
    ''' </summary>
    ''' <param name="applicationName">der AppName eines Programms</param>
    ''' <returns></returns>
    Public Function GetAppLicense(ByVal applicationName As String) As AppLicense
      Dim licenses = GetAppLicense()
      ' Counts the entries for this app name, compared without case, that have no ValidTo or whose
      ' ValidTo date is today or later.
      Dim count = (From l In licenses
                   Where (l.AppName.ToLower = applicationName.ToLower AndAlso (Not l.ValidTo.HasValue OrElse l.ValidTo.Value.Date >= Date.Now.Date))
          ).Count
      ' Exactly one valid match is returned. With zero or two or more valid matches, the method
      ' moves on to the error checks.
      If count = 1 Then
        Return (From l In licenses
                Where (l.AppName.ToLower = applicationName.ToLower AndAlso (Not l.ValidTo.HasValue OrElse l.ValidTo.Value.Date >= Date.Now.Date))
                Select l
          ).First
      Else
        ' Counts the matching entries that have no ValidTo or a ValidTo date before today.
        ' Example: a single license whose ValidTo was yesterday fails the first count, gives 1
        ' here, and raises ExpiredLicenseException.
        count = (From l In licenses
                 Where (l.AppName.ToLower = applicationName.ToLower AndAlso (Not l.ValidTo.HasValue OrElse l.ValidTo.Value.Date < Date.Now.Date))
          ).Count
        If count = 1 Then
          Throw New ExpiredLicenseException(applicationName)
        Else
          ' This check looks at every stored license, not only those for the configured server and
          ' catalog, and compares names exactly. Any such hit raises InvalidLicenseException; with
          ' no hit, Nothing is returned.
          count = (From l In GetAllLicenses()
                   Where (l.AppName = applicationName)
            ).Count
          If count > 0 Then
            Throw New InvalidLicenseException(applicationName)
          End If
        End If
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Leihen einer Lizens
    ''' </summary>
    Public Sub BorrowLicense(license As AppLicense)
      ' Only licenses for the configured server and catalog can be borrowed. When the ID is not
      ' found among them, nothing happens.
      Dim licenses = GetAppLicense()
      Dim count = (From l In licenses
         Where (l.LicenseID = license.LicenseID)
       ).Count
      If count = 1 Then
        Dim foundLicense = (From l In licenses
                            Where (l.LicenseID = license.LicenseID)
                            Select l
          ).First
        Dim l1 = (From l In ObjectContext.License
                  Where l.LicenseID = foundLicense.LicenseID
                  Select l).First
        ' The counts of the stored license drop by the amounts in the passed license. The code is
        ' read back only after that, so the written code reflects the new counts.
        foundLicense.CountFull -= license.CountFull
        foundLicense.CountInfo -= license.CountInfo
        l1.Code = foundLicense.DecryptedCode
        ' Saves at once, so any other changes staged in the shared context are written too.
        SaveChanges()
      End If
    End Sub

    ''' <summary>
    ''' Leihen einer Lizens zurückgeben
    ''' </summary>
    Public Sub UnBorrowLicense(license As AppLicense)
      Dim licenses = GetAppLicense()
      Dim count = (From l In licenses
         Where (l.LicenseID = license.LicenseID)
       ).Count
      If count = 1 Then
        Dim foundLicense = (From l In licenses
                            Where (l.LicenseID = license.LicenseID)
                            Select l
          ).First
        Dim l1 = (From l In ObjectContext.License
                  Where l.LicenseID = foundLicense.LicenseID
                  Select l).First
        ' Mirror of BorrowLicense: the returned amounts are added back before the code is
        ' rewritten and saved.
        foundLicense.CountFull += license.CountFull
        foundLicense.CountInfo += license.CountInfo
        l1.Code = foundLicense.DecryptedCode
        SaveChanges()
      End If
    End Sub

    ''' <summary>
    ''' Fügt ein Lizenzeinträg hinzu
    ''' </summary>
    Public Function AddToLicenseLog(license As AppLicense, licenseType As Integer, fileName As String, userID As Guid) As LicenseLog
      ' Records the same type as both the requested and the used license type.
      Return AddToLicenseLog(license, licenseType, licenseType, fileName, userID)
    End Function


    ''' <summary>
    ''' Fügt ein Lizenzeinträg hinzu
    ''' </summary>
    Public Function AddToLicenseLog(license As AppLicense, licenseType As Integer, licenseTypeUsed As Integer, fileName As String, userID As Guid) As LicenseLog
      ' Fills in the current time, the local machine name and a new log ID.
      Return AddToLicenseLog(license, licenseType, licenseTypeUsed, fileName, userID, Date.Now, Environment.MachineName, Guid.NewGuid)
    End Function

    ''' <summary>
    ''' Fügt ein Lizenzeinträg hinzu
    ''' </summary>
    Public Function AddToLicenseLog(license As AppLicense, licenseType As Integer, licenseTypeUsed As Integer, fileName As String, userID As Guid, loginDate As Date?, computerName As String, id As Guid) As LicenseLog

      Dim licLog = LicenseLog.CreateLicenseLog(id, computerName, fileName)
      ' The license is looked up by app name through GetAppLicense(String), so an expired or
      ' invalid license throws here.
      licLog.License = Me.GetLicense(license.AppName)
      ' First throws if no User has the given ID.
      licLog.User = (From u In Me.ObjectContext.User
                     Where u.UserID = userID).First
      licLog.LicenseType = licenseType
      licLog.LicenseTypeUsed = licenseTypeUsed
      licLog.TimeStamp = loginDate
      ' Staged only; the caller must call SaveChanges.
      Me.AddToLicenseLog(licLog)
      Return licLog
    End Function

    ''' <summary>
    ''' Fügt ein Lizenzeinträg hinzu
    ''' </summary>
    Private Sub AddToLicenseLog(licenseLog As LicenseLog)
      Me.ObjectContext.AddToLicenseLog(licenseLog)
    End Sub

    ''' <summary>
    ''' Hole alle licence log
    ''' </summary>
    ''' <returns></returns>
    Public Function GetLicenseLog() As List(Of LicenseLog)

      ' Ordered by TimeStamp, oldest first.
      Dim list = (From l In Me.ObjectContext.LicenseLog
                  Order By (l.TimeStamp)
                  Select l).ToList

      For Each licLog In list
        ' Loads each entry's License and User references before the list is returned, so callers
        ' can read them from the entries.
        licLog.LicenseReference.LazyLoad()
        licLog.UserReference.LazyLoad()
      Next
      Return list
    End Function


    ''' <summary>
    ''' Gibt den jüngsten Lizenzlog-Eintrag zurück - sofern das Programm mit der Lizenz am gleichen computer gestartet wurde
    ''' </summary>
    Public Function GetLicenseLog(appName As String, user As User) As LicenseLog
      ' One row per log entry of this user on this machine, joined with its license and ordered by
      ' TimeStamp, oldest first.
      Dim triples = (From liclog In Me.ObjectContext.LicenseLog
                     Join lic In Me.ObjectContext.License On liclog.License.LicenseID Equals lic.LicenseID
                     Where liclog.User.UserID = user.UserID AndAlso liclog.ComputerName = Environment.MachineName
                     Order By (liclog.TimeStamp)
                     Select liclog, lic).ToList

      Dim l = (From t In triples
               Select New AppLicense With {.LicenseID = t.lic.LicenseID, .DecryptedCode = t.lic.Code}).ToList
      ' Counts rows, not distinct licenses, so two log entries for the same app give 2 and the
      ' method returns Nothing.
      Dim count = (From a In l
                   Where a.AppName.ToLower = appName.ToLower
        ).Count
      If count = 1 Then
        Dim foundLicense = (From a In l
                            Where a.AppName.ToLower = appName.ToLower
                            Select a).First
        ' Returns the first row, which is the earliest by TimeStamp among the rows for the found
        ' license.
        Return (From l1 In triples
                Where l1.lic.LicenseID = foundLicense.LicenseID
                Select l1.liclog
          ).First
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Entfernen eine Lizenzeinträge
    ''' </summary>
    Public Sub DeleteLicenseLog(licenseLogID As Guid)
      ' Runs directly against the LicenseLog table, so it takes effect without SaveChanges and
      ' regardless of what is staged in the context.
      Database.ExecuteScalar(String.Format("DELETE FROM {0} WHERE {1} = '{2}'", "LicenseLog", "LicenseLogID", licenseLogID.ToString))
    End Sub

    ''' <summary>
    ''' Gibt die Anzahl in Nutzung
    ''' </summary>
    ''' <param name="licenseID">LizensID</param>
    ''' <param name="licenseType">LizensTyp full oder info</param>
    ''' <param name="realUsage">Reale Abfrage ja / nein</param>
    Public Function GetCountUsed(licenseID As Guid, licenseType As LicenseBL.LicenseTypeEnum, realUsage As Boolean) As Integer
      ' With realUsage the count is matched on LicenseTypeUsed, otherwise on the requested
      ' LicenseType. Example: a log row with type full and used type info counts for full only
      ' when realUsage is False.
      Dim count = (From l In Me.ObjectContext.LicenseLog
                   Where l.License.LicenseID = licenseID AndAlso (If(realUsage, l.LicenseTypeUsed = licenseType, l.LicenseType = licenseType))
        ).Count
      Return count
    End Function

    ''' <summary>
    ''' Gibt die Anzahl in Nutzung
    ''' </summary>
    Public Function GetCountUsed() As Integer
      ' Counts every log entry, across all licenses and types.
      Dim count = Me.ObjectContext.LicenseLog.Count
      Return count
    End Function


    ''' <summary>
    ''' Änderungen Speichern
    ''' </summary>
    ''' <returns></returns>
    Public Function SaveChanges() As Integer
      Return Me.ObjectContext.SaveChanges()
    End Function

    Private _disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me._disposedValue Then
        If disposing Then
        End If
        ' The context is disposed whether or not disposing is True. If it was never used, the
        ' property first fetches it from ApplicationInfo and then disposes it. The connection
        ' object is not disposed here.
        Me.ObjectContext.Dispose()
      End If
      Me._disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
      Dispose(True)
      ' Stops the finalizer from running, since the cleanup has already been done.
      GC.SuppressFinalize(Me)
    End Sub
  End Class
End Namespace
