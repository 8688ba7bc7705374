Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml.Linq
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.LicenseService
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Tools
Imports CynoDor.SharedUI.Windows
Imports Microsoft.Win32
Imports LicenseService = CynoDor.Project.Management.Shared.LicenseService
Imports WarningException = CynoDor.Shared.Error.WarningException

Namespace License
    ''' <summary>
    ''' Business logic for application licences. Licences are cached in the local store through
    ''' LicenseDataBL and refreshed from the licence web service or from an imported XML file. Each
    ''' grant is recorded as a licence-log row plus a log file name under LicenseLogDirectory. Used
    ''' counts from those rows decide whether a full or an info licence can be handed out.
    ''' </summary>
    Public Class LicenseBL

#Region " Module variables "

        ''' <summary>
        ''' Numeric values are persisted. AddLicenseLog writes the literal 3, which equals Test, and
        ''' GetLicenseType casts stored values straight back to this enum.
        ''' </summary>
        Public Enum LicenseTypeEnum
            Unknown = 0
            Full = 1
            Info = 2
            Test = 3
        End Enum

        ''' <summary>
        ''' Set only by the two-argument constructor.
        ''' </summary>
        Private Property CurrentApplicationType As ApplicationTypeEnum

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Leaves CurrentApplicationType at its default. The shared ApplicationInfo user is left as
        ''' it is.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Writes the user into the process-wide ApplicationInfo singleton. Every later call on any
        ''' LicenseBL instance, such as GetLicenseType and AddLicenseLog, uses that user.
        ''' </summary>
        Public Sub New(user As User, applicationType As ApplicationTypeEnum)
            ApplicationInfo.GetInfo.User = user
            Me.CurrentApplicationType = applicationType
        End Sub

#End Region

        ''' <summary>
        ''' Asks the service to create a test licence, then pulls every licence for this customer,
        ''' server and database. Only the entry whose ApplicationName equals appName is stored
        ''' locally, and the method reads it back from the local store. Any failure, including a
        ''' missing customer ID from GetCustomerID, is written to the protocol and turns into
        ''' Nothing. CheckLicense then reports that as an expired licence.
        ''' </summary>
        Private Function CreateTestLicense(appName As String) As AppLicense
            Try
                With ApplicationInfo.GetInfo()
                    Using proxy As LicenseServiceClient = .LicenseServiceClient
                        proxy.CreateTestLicense(GetCustomerID(), appName, .Item(False).Server, .Item(False).Database)

                        ' The service returns all of the customer's licences for this server and
                        ' catalog, so the loop filters by application name.
                        For Each licenseResult As LicenseService.License In proxy.GetServerLicense(GetCustomerID(), .Item(False).Server, .Item(False).Database).ToList
                            If licenseResult.ApplicationName = appName Then
                                Using dataBL As New LicenseDataBL()
                                    dataBL.AddLicense(licenseResult.ApplicationName,
                                                      licenseResult.ServerName,
                                                      licenseResult.Catalog,
                                                      licenseResult.Code,
                                                      licenseResult.CountFull,
                                                      licenseResult.CountInfo,
                                                      licenseResult.ValidTo)
                                    dataBL.SaveChanges()
                                End Using
                            End If
                        Next
                    End Using

                    ' A fresh LicenseDataBL is used so the result comes from what was just saved
                    ' rather than from the service objects.
                    Using dataBL As New LicenseDataBL()
                        Return dataBL.GetAppLicense(appName)
                    End Using
                End With
            Catch ex As Exception
                ApplicationInfo.GetInfo.Protocol.Write(New Exception($"Es konnte keine Testlizenz für {appName.Highlight} erzeugt werden.", ex))
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Rebuilds the local licence table from the service for the current customer, server and
        ''' database. If anything fails, including a missing customer ID, it falls back to the
        ''' interactive file import.
        ''' </summary>
        Public Sub UpdateLicense()
            Dim hasError As Boolean = False

            Try
                Dim customerID As Guid = GetCustomerID()
                Using proxy As LicenseServiceClient = ApplicationInfo.GetInfo.LicenseServiceClient()
                    ' Existing log entries are captured before the licences are deleted.
                    ' Afterwards they are written back with their original IDs, user, timestamp,
                    ' file name and computer name, so current grants survive the refresh.
                    Dim licenseLogs As List(Of LicenseLog)
                    Using dataBL As New LicenseDataBL()
                        licenseLogs = dataBL.GetLicenseLog()
                    End Using

                    Using dataBL As New LicenseDataBL()
                        ' The old licence rows are deleted and the new ones added within the same
                        ' LicenseDataBL instance, and the changes are saved once at the end.
                        dataBL.DeleteLicenses()
                        For Each licenseResult As LicenseService.License In proxy.GetServerLicense(customerID, ApplicationInfo.GetInfo.Item(False).Server, ApplicationInfo.GetInfo.Item(False).Database).ToList
                            dataBL.AddLicense(licenseResult.ApplicationName,
                                              licenseResult.ServerName,
                                              licenseResult.Catalog,
                                              licenseResult.Code,
                                              licenseResult.CountFull,
                                              licenseResult.CountInfo,
                                              licenseResult.ValidTo)
                        Next
                        dataBL.SaveChanges()
                    End Using

                    Using dataBL As New LicenseDataBL()
                        For Each logEntry In licenseLogs
                            ' The new entry is linked through a throwaway AppLicense that carries
                            ' only the stored code. The same stored type is passed as both the
                            ' granted type and the used type.
                            dataBL.AddToLicenseLog(New AppLicense With {.DecryptedCode = logEntry.License.Code},
                                                   logEntry.LicenseType.Value,
                                                   logEntry.LicenseType.Value,
                                                   logEntry.FileName,
                                                   logEntry.User.UserID,
                                                   logEntry.TimeStamp,
                                                   logEntry.ComputerName,
                                                   logEntry.LicenseLogID)
                        Next
                        dataBL.SaveChanges()
                    End Using
                End Using
            Catch ex As Exception
                hasError = True
                ApplicationInfo.GetInfo.Protocol.Write(ex)
            End Try

            ' The import runs outside the Try, so an InvalidLicenseException thrown by a declined
            ' import dialog reaches the caller.
            If hasError Then
                ImportLicenseFile()
            End If
        End Sub

        ''' <summary>
        ''' Shows the import prompt first. Declining it throws InvalidLicenseException. Cancelling
        ''' the file picker after accepting returns without importing and without an error.
        ''' </summary>
        Public Sub ImportLicenseFile()
            With New ImportLicenseWindow
                ' ShowDialog returns a nullable Boolean. A Nothing result counts as False here.
                If .ShowDialog Then
                    With New OpenFileDialog
                        .Filter = "CynoDor Lizenz (*.xml)|*.xml"
                        .FileName = "*.xml"
                        If .ShowDialog() Then
                            Dim filename As String = .FileName

                            ImportLicenseFile(filename)
                        End If
                    End With
                Else
                    Throw New InvalidLicenseException("CynoDor")
                End If

            End With
        End Sub

        ''' <summary>
        ''' Imports a licence XML file. The encrypted Infos element identifies the customer and the
        ''' expiry date. Every License element supplies a licence ID and code, and all locally
        ''' stored licences are replaced by these.
        ''' </summary>
        Private Sub ImportLicenseFile(fileName As String)
            Dim xmlDoc As XDocument
            Try
                ' If XDocument.Load fails, the file is read as text and parsed as a second
                ' attempt. An error from the second attempt is not caught.
                xmlDoc = XDocument.Load(fileName)
            Catch ex As Exception
                xmlDoc = XDocument.Parse(File.ReadAllText(fileName))
            End Try

            Dim encryptedInfos As String = xmlDoc.Descendants(XName.Get("Infos")).Value
            ' An empty Infos value, including a file with no Infos element at all, is treated as a
            ' damaged file.
            If encryptedInfos.IsEmpty Then
                Throw New WarningException($"Die Lizenzdatei ist fehlerhaft.{Environment.NewLine}Bitte wenden Sie sich an den CynoDor-Support.")
            End If

            ' The decrypted text must itself be XML with Customer/ID, Customer/Name and ValidTo
            ' elements. XElement.Parse throws otherwise.
            Dim infos As String = Security.Decrypt(encryptedInfos, "<LICENSE_FILE_KEY>")
            Dim infoElement As XElement = XElement.Parse(infos)
            Dim customerID As String = infoElement.Descendants(XName.Get("Customer")).Descendants(XName.Get("ID")).Value
            Dim customerName As String = infoElement.Descendants(XName.Get("Customer")).Descendants(XName.Get("Name")).Value
            Dim validToS As String = infoElement.Descendants(XName.Get("ValidTo")).Value
            ' Date.Parse uses the current culture, so the ValidTo text must be in a format that
            ' culture accepts.
            Dim validToD As DateTime = Date.Parse(validToS)

            ' Only the date part is compared, so a file whose ValidTo is today is still accepted.
            ' It is rejected from the following day on.
            If Date.Now.Date > validToD.Date Then
                Throw New Exception("Die Lizenzdatei ist veraltet. Bitt kontaktieren Sie den CynoDor Support.")
            End If

            ' Kundennummer und Kundenname setzen
            If String.IsNullOrEmpty(ApplicationInfo.GetInfo.Customer.ID) Then
                ApplicationInfo.GetInfo.Customer.ID = customerID
                ApplicationInfo.GetInfo.Customer.Name = customerName
            Else
                ' When a customer is already known, the file must belong to the same customer ID.
                ' The comparison is an exact string comparison.
                If ApplicationInfo.GetInfo.Customer.ID <> customerID Then
                    Throw New Exception("Die Lizenzdatei ist ungültig. Bitt kontaktieren Sie den CynoDor Support.")
                End If
            End If

            Using dataBL As New LicenseDataBL()
                dataBL.DeleteLicenses()
                For Each licenseElement As XElement In xmlDoc.Descendants(XName.Get("License"))
                    Dim licenseIdS As String = licenseElement.Descendants(XName.Get("LicenseID")).Value
                    ' The Guid constructor throws FormatException if LicenseID is not a valid GUID
                    ' string.
                    Dim licenseID As New Guid(licenseIdS)
                    Dim code As String = licenseElement.Descendants(XName.Get("Code")).Value


                    ' Application name, server, catalog, counts and expiry are read back from this
                    ' AppLicense. Only the licence ID and code come directly from the file.
                    Dim licenseInfo As New AppLicense With {.LicenseID = licenseID, .DecryptedCode = code}

                    dataBL.AddLicense(licenseInfo.AppName,
                                      licenseInfo.ServerName,
                                      licenseInfo.Catalog,
                                      code,
                                      licenseInfo.CountFull,
                                      licenseInfo.CountInfo,
                                      licenseInfo.ValidTo)
                Next
                dataBL.SaveChanges()
            End Using
        End Sub


        ''' <summary>
        ''' True for any stored licence type other than Unknown, including Test. False when the
        ''' current user has no log entry for the application.
        ''' </summary>
        Public Function LicenseAvailable(appName As String) As Boolean
            Select Case GetLicenseType(appName)
                Case LicenseTypeEnum.Unknown
                    Return False
                Case Else

            End Select
            Return True
        End Function

        ''' <summary>
        ''' Runs the cleanup on a background worker, so it returns before any file is deleted.
        ''' </summary>
        Public Shared Sub CleanUpLicenseLog()
            CleanUpLicenseLog(True)
        End Sub

        ''' <summary>
        ''' In the synchronous case, exceptions from reading the log propagate to the caller. The
        ''' background path catches and logs them instead.
        ''' </summary>
        Public Shared Sub CleanUpLicenseLog(useBackgroundWorker As Boolean)
            If useBackgroundWorker Then
                Dim backgroundWorker As New BackgroundWorker
                AddHandler backgroundWorker.DoWork, AddressOf CleanUpLicenseLogBackgroundWorkerDoWork
                backgroundWorker.RunWorkerAsync()
            Else
                DoCleanUpLicenseLogs()
            End If
        End Sub

        ''' <summary>
        ''' A BackgroundWorker would otherwise hold an unhandled exception from DoWork for
        ''' RunWorkerCompleted, which nobody subscribes to. It is therefore written to the protocol
        ''' here.
        ''' </summary>
        Private Shared Sub CleanUpLicenseLogBackgroundWorkerDoWork(sender As Object, e As DoWorkEventArgs)
            Try
                DoCleanUpLicenseLogs()
            Catch ex As Exception
                ApplicationInfo.GetInfo.Protocol.Write(ex)
            End Try
        End Sub

        Private Shared Sub DoCleanUpLicenseLogs()
            Using dataBL As New LicenseDataBL()
                Dim logs = dataBL.GetLicenseLog()
                ' Entries without a file name are never touched by the cleanup.
                For Each log In (From m As LicenseLog In logs
                                 Where Not String.IsNullOrEmpty(m.FileName)
                                 Select m)
                    CleanUpLicenseLog(log)
                Next
            End Using

        End Sub

        ''' <summary>
        ''' Tries to delete the entry's log file and removes the database row only when
        ''' TryDeleteFile reports success. An entry whose file cannot be deleted keeps its row and
        ''' is tried again on the next cleanup.
        ''' </summary>
        Private Shared Sub CleanUpLicenseLog(log As LicenseLog)
            Try
                Dim logFileName As String = Path.Combine(ApplicationInfo.GetInfo.LicenseLogDirectory, log.FileName)
                ApplicationInfo.GetInfo.Debug.Write("delete try: " + log.FileName,
                                                    "LicenseBL CleanUpLicenseLog")
                If InOut.TryDeleteFile(logFileName) Then
                    Using dataBL As New LicenseDataBL()
                        dataBL.DeleteLicenseLog(log.LicenseLogID)
                    End Using
                End If

                ' This line runs even when TryDeleteFile returned False, so a "delete succcess"
                ' message does not prove the file is gone.
                ApplicationInfo.GetInfo.Debug.Write("delete succcess: " + logFileName,
                                        "LicenseBL CleanUpLicenseLog")

            Catch exIO As IOException
                ApplicationInfo.GetInfo.Debug.Write("delete failed (IOException): " + log.FileName,
                                                   "LicenseBL CleanUpLicenseLog")
            Catch ex As Exception
                ApplicationInfo.GetInfo.Debug.Write("delete failed (Exception): " + log.FileName,
                                                    "LicenseBL CleanUpLicenseLog")
                ApplicationInfo.GetInfo.Protocol.Write(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Grants a licence for appName to the current user and returns the created log, or throws
        ''' when none can be granted. Each path that does not return a log ends in
        ''' InUseLicenseException, including a user declining a prompt.
        ''' </summary>
        Public Function CheckLicense(appName As String,
                                     group As Group,
                                     checkAlkis As Boolean,
                                     cleanLicenseLog As Boolean) As LicLog
            Dim infoOnly As Boolean
            Dim bypassInfoLicLock As Boolean = appName.IsEqual("ALKIS", True)
            ' For ALKIS with checkAlkis False, no check is made and Nothing is returned, so
            ' callers must accept a Nothing result.
            If Not checkAlkis AndAlso bypassInfoLicLock Then
                Return Nothing
            End If

            If cleanLicenseLog Then
                CleanUpLicenseLog(True)
            End If

            ' When no licence is stored, a test licence is requested from the service. If that
            ' also yields nothing, the licence counts as expired.
            Dim licenseInfo As AppLicense = New LicenseDataBL().GetAppLicense(appName)

            If licenseInfo.IsNull Then
                licenseInfo = CreateTestLicense(appName)
            End If

            If licenseInfo.IsNull Then
                Throw New ExpiredLicenseException(appName)
            ElseIf licenseInfo.ValidTo.HasValue Then
                CheckLicenseExpires(licenseInfo, appName)
            End If

            Dim lockFullLicensesForinfoUsers As Boolean = ApplicationInfo.GetInfo.LockFullLicensesForInfoUsers

            ' Free counts are the current capacity minus the usage reported by GetCountUsed with
            ' realUsage False. Example: CountFullCurrent 5 with 5 full uses and CountInfoCurrent 3
            ' with 1 info use gives 0 free full and 2 free info, so countFreeLicenses is 2.
            Dim countFreeFullLicenses As Integer = licenseInfo.CountFullCurrent - GetCountFullUsed(licenseInfo, False)
            Dim countFreeInfoLicenses As Integer = licenseInfo.CountInfoCurrent - GetCountInfoUsed(licenseInfo, False)
            ' These use the same subtraction with realUsage True. The branches below test them
            ' alongside the free counts.
            Dim countUsedFullLicenses As Integer = licenseInfo.CountFullCurrent - GetCountFullUsed(licenseInfo, True)
            Dim countUsedInfoLicenses As Integer = licenseInfo.CountInfoCurrent - GetCountInfoUsed(licenseInfo, True)
            Dim countFreeLicenses As Integer = countFreeFullLicenses + countFreeInfoLicenses
            Dim isInfoUser As Boolean

            ' With a group, the user counts as an info user only when their state in that group is
            ' DisabledLoggedIn.
            If group.IsNotNull Then
                isInfoUser = (ProjektManagementDataStoreBL.GetGroupUserState(group.GroupID, ApplicationInfo.GetInfo.User) = GroupUserState.DisabledLoggedIn)
            Else
                Select Case ApplicationInfo.GetInfo.ApplicationType
                    ' For these two application types the user is never an info user. The fallback
                    ' to an info licence below is skipped, so only a full licence can be granted.
                    Case ApplicationTypeEnum.City_VM, ApplicationTypeEnum.ESF_VM
                        isInfoUser = False
                        infoOnly = True
                    Case Else
                        ' An ALKIS check never treats a read-only user as an info user.
                        isInfoUser = (ApplicationInfo.GetInfo.User.GetUserState = UserState.[ReadOnly]) AndAlso Not bypassInfoLicLock
                End Select
            End If


            ' Nothing is granted unless at least one licence of either kind is counted free.
            If countFreeLicenses > 0 Then
                If isInfoUser Then
                    If countUsedInfoLicenses > 0 Then
                        Return AddLicenseLog(licenseInfo, LicenseTypeEnum.Info)

                    ElseIf Not lockFullLicensesForinfoUsers Then

                        ' An info user may take a full licence only when full licences are not
                        ' locked for info users and the user confirms. The log then records Full
                        ' as the type and Info as the type used.
                        If countFreeFullLicenses > 0 OrElse countUsedFullLicenses > 0 Then
                            If AskForFullLicense(appName) Then
                                Return AddLicenseLog(licenseInfo,
                                    LicenseTypeEnum.Full,
                                    LicenseTypeEnum.Info)
                            End If
                        End If
                    End If

                Else
                    If countUsedFullLicenses > 0 Then
                        Return AddLicenseLog(licenseInfo, LicenseTypeEnum.Full)

                    ElseIf Not infoOnly AndAlso (countFreeInfoLicenses > 0 OrElse countUsedInfoLicenses > 0) Then
                        ' A full user who accepts an info licence is switched to read-only for the
                        ' rest of the session before the info grant is logged.
                        If AskForInfoLicense(appName) Then
                            ApplicationInfo.GetInfo.UserState = UserState.ReadOnly
                            Return AddLicenseLog(licenseInfo, LicenseTypeEnum.Info)
                        End If
                    End If
                End If
            End If

            Throw New InUseLicenseException(appName)
        End Function

        ''' <summary>
        ''' Yes/no prompt that asks whether to use an info licence because no full licence is free.
        ''' </summary>
        Private Function AskForInfoLicense(appName As String) As Boolean

            Dim message As String = $"Es sind keine freien Voll-Lizenzen für die Anwendung {appName.Highlight} verfügbar.{Environment.NewLine}Möchten Sie eine Auskunfts-Lizenz nutzen?"

            Return Helper.MessageBoxYesNo(message, title:=Nothing, icon:=TaskDialog.TaskDialogIcon.Question) = MessageBoxResult.Yes
        End Function

        ''' <summary>
        ''' Yes/no prompt that asks whether to use a full licence because no info licence is free.
        ''' </summary>
        Private Function AskForFullLicense(appName As String) As Boolean
            Dim message As String = $"Es sind keine freien Auskunfts-Lizenzen für die Anwendung {appName.Highlight} verfügbar.{Environment.NewLine}Möchten Sie eine Voll-Lizenz nutzen?"

            Return Helper.MessageBoxYesNo(message, title:=Nothing, icon:=TaskDialog.TaskDialogIcon.Question) = MessageBoxResult.Yes
        End Function

        ''' <summary>
        ''' Warns when ValidTo is within 30 days of today. Example: ValidTo ten days from today
        ''' gives time.Days = 10 and a message about 10 days; 45 days gives no message. Days counts
        ''' whole days, so a ValidTo with a time of day later today still counts as 0.
        ''' </summary>
        Private Sub CheckLicenseExpires(licenseInfo As AppLicense, appName As String)
            Dim time As TimeSpan = licenseInfo.ValidTo.Value - DateTime.Now.Date

            If time.Days = 0 Then
                Dim msg = $"Die Lizenz für die Anwendung {appName.Highlight} läuft heute ab."
                Helper.MessageBoxWarning(msg)
            ElseIf time.Days = 1 Then
                Dim msg = $"Die Lizenz für die Anwendung {appName.Highlight} läuft morgen ab."
                Helper.MessageBoxWarning(msg)
            ElseIf time.Days <= 30 Then
                Dim msg = $"Die Lizenz für die Anwendung {appName.Highlight} läuft in {time.Days} Tagen ab."
                Helper.MessageBoxWarning(msg)
            End If
        End Sub

        ''' <summary>
        ''' Each call opens its own LicenseDataBL and does not dispose it.
        ''' </summary>
        Private Function GetCountFullUsed(licenseInfo As AppLicense, realUsage As Boolean) As Integer
            Return New LicenseDataBL().GetCountUsed(licenseInfo.LicenseID, LicenseTypeEnum.Full, realUsage)
        End Function

        Private Function GetCountInfoUsed(licenseInfo As AppLicense, realUsage As Boolean) As Integer
            Return New LicenseDataBL().GetCountUsed(licenseInfo.LicenseID, LicenseTypeEnum.Info, realUsage)
        End Function

        ''' <summary>
        ''' Logs a grant whose granted and used types are the same.
        ''' </summary>
        Private Function AddLicenseLog(licenseInfo As AppLicense, licenseType As LicenseTypeEnum) As LicLog
            Return AddLicenseLog(licenseInfo, licenseType, licenseType)
        End Function

        ''' <summary>
        ''' Writes a licence-log row and returns a LicLog describing it. The log file path is only
        ''' generated here. FileInfo supplies its short name for the row and its full path for the
        ''' result, and no file is created.
        ''' </summary>
        Private Function AddLicenseLog(licenseInfo As AppLicense, licenseType As LicenseTypeEnum, licenseTypeUsed As LicenseTypeEnum) As LicLog
            Dim logFileName As String = GetLogFileName(licenseInfo, licenseType)
            Dim logFile As New FileInfo(logFileName)

            Dim licenseLogID As Guid
            Using dataBL As New LicenseDataBL()
                Dim licenseTypeID As Integer = licenseType
                ' Any licence with an expiry date is logged with type ID 3, the Test value,
                ' whatever type was granted. The returned LicLog still carries the requested type.
                If licenseInfo.ValidTo.HasValue Then
                    licenseTypeID = 3
                End If
                With dataBL.AddToLicenseLog(licenseInfo, licenseTypeID, licenseTypeUsed, logFile.Name, ApplicationInfo.GetInfo.User.UserID)
                    licenseLogID = .LicenseLogID
                End With
                dataBL.SaveChanges()
            End Using

            Dim typeMapBasic As String = ""
            ' Single-letter code for the granted type. It is empty for Unknown.
            Select Case licenseType
                Case LicenseTypeEnum.Full
                    typeMapBasic = "V"
                Case LicenseTypeEnum.Info
                    typeMapBasic = "A"
                Case LicenseTypeEnum.Test
                    typeMapBasic = "T"
            End Select

            Return New LicLog() With {.LicenseLogID = licenseLogID,
                                      .LicenseID = licenseInfo.LicenseID,
                                      .AppName = licenseInfo.AppName,
                                      .FileName = logFile.FullName,
                                      .LicenseType = licenseType,
                                      .LicenseTypeUsed = licenseTypeUsed,
                                      .TypeMapBasic = typeMapBasic
                                      }
        End Function

        ''' <summary>
        ''' Returns the stored type of the current user's log entry for appName. Returns Unknown
        ''' when there is no entry or the entry has no type.
        ''' </summary>
        Public Function GetLicenseType(appName As String) As LicenseTypeEnum
            Using dataBL As New LicenseDataBL()
                Dim logEntry As LicenseLog = dataBL.GetLicenseLog(appName, ApplicationInfo.GetInfo.User)

                If logEntry IsNot Nothing AndAlso logEntry.LicenseType.HasValue Then
                    Return logEntry.LicenseType.Value
                End If
            End Using

            Return LicenseTypeEnum.Unknown
        End Function

        ''' <summary>
        ''' Removes only the licence-log row. The log file named in it is not deleted here.
        ''' </summary>
        Public Sub FreeLicense(licenseLogId As Guid)
            Using dataBL As New LicenseDataBL()
                dataBL.DeleteLicenseLog(licenseLogId)
            End Using

        End Sub

        ''' <summary>
        ''' Throws WarningException when no customer ID is configured. The Guid constructor throws
        ''' FormatException when the stored ID is not a GUID.
        ''' </summary>
        Private Function GetCustomerID() As Guid
            Dim customerID As String = ApplicationInfo.GetInfo.Customer.ID

            If String.IsNullOrEmpty(customerID) Then
                Dim msg As String = $"Es konnten keine Kundeninformationen gefunden werden.{Environment.NewLine}Bitte kontaktieren Sie den CynoDor Support."
                Throw New WarningException(msg)
            End If
            Return New Guid(customerID)
        End Function

        ''' <summary>
        ''' Info grants get the "_A" suffix. Full and every other type fall back to "_V".
        ''' </summary>
        Private Function GetLogFileName(licenseInfo As AppLicense, licenseType As LicenseTypeEnum) As String
            Dim baseFileName As String = $"~{licenseInfo.AppName}_V"

            Select Case licenseType
                Case LicenseTypeEnum.Full
                    baseFileName = $"~{licenseInfo.AppName}_V"
                Case LicenseTypeEnum.Info
                    baseFileName = $"~{licenseInfo.AppName}_A"
            End Select

            Return GetLogFileName(baseFileName, ApplicationInfo.GetInfo.SessionId)
        End Function

        ''' <summary>
        ''' Builds LicenseLogDirectory\&lt;base&gt;_&lt;counter&gt;_&lt;up to 4 digits&gt;.log. The
        ''' digits are the absolute hash of a new GUID, cut by TrimToMaxLength, so repeated calls in
        ''' one session give different names.
        ''' </summary>
        Private Function GetLogFileName(baseFileName As String, counter As String) As String
            Dim licenseLogFile As String = Path.Combine(ApplicationInfo.GetInfo.LicenseLogDirectory, $"{baseFileName}_{counter}_{Math.Abs(Guid.NewGuid().GetHashCode()).ToString.TrimToMaxLength(4)}.log")

            Return licenseLogFile
        End Function

        ''' <summary>
        ''' Returns Nothing for a null or empty key without calling the service. Otherwise the key
        ''' is sent with the current server, database and the liz.mdb contents, which may be
        ''' Nothing.
        ''' </summary>
        Public Function GetCustomerID(registrationKey As String) As String
            If Not String.IsNullOrEmpty(registrationKey) Then
                Using proxy As LicenseServiceClient = ApplicationInfo.GetInfo.LicenseServiceClient
                    Return proxy.GetCustomerID(registrationKey, ApplicationInfo.GetInfo.Item(False).Server, ApplicationInfo.GetInfo.Item(False).Database, GetLizMDB())
                End Using
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads liz.mdb from the application folder into the service's LizMDB shape. Returns
        ''' Nothing when the file does not exist.
        ''' </summary>
        Private Function GetLizMDB() As LicenseService.LizMDB

            Dim filename As String = Path.Combine(ApplicationInfo.GetInfo.AppPath, "liz.mdb")
            If File.Exists(filename) Then

                Dim lizMdbInfo As New LicenseService.LizMDB
                Dim accDB As New AccDatabase(New AccSettings(filename, "<ACCESS_DB_PASSWORD>"))

                Dim lizList As New List(Of LicenseService.Liz)
                With accDB.GetDataTable("liz")
                    For Each licRow As DataRow In .Rows
                        ' Columns are mapped as they are named in the Access tables, through the
                        ' GetRecValue helpers.
                        lizList.Add(New LicenseService.Liz With {
                            .AppName = GetTrimmedRecValueS(licRow, "S1"),
                            .CountFull = GetRecValueI(licRow, "S2"),
                            .CountInfo = GetRecValueI(licRow, "S3"),
                            .TestFirst = GetRecValueI(licRow, "S5"),
                            .TestLast = GetRecValueI(licRow, "S6"),
                            .VersionInteger = GetRecValueI(licRow, "S8")
                        })
                    Next
                End With
                lizMdbInfo.Liz = lizList.ToArray

                Dim tabKeys As New List(Of LicenseService.TabKey)
                With accDB.GetDataTable("tabKey")
                    ' Only the first row of tabKey is used, so the table must contain at least one
                    ' row or Rows(0) throws.
                    Dim firstRow As DataRow = .Rows(0)
                    Dim mandant As New LicenseService.TabKey With
                            {
                            .Key = GetRecValueI(firstRow, "S1"),
                            .ComputerCode = GetRecValueI(firstRow, "S4"),
                            .Updateable = GetRecValueB(firstRow, "S6"),
                            .Comment = GetTrimmedRecValueS(firstRow, "S7")
                            }
                    tabKeys.Add(mandant)

                    lizMdbInfo.TabKey = mandant
                End With

                Return lizMdbInfo
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the total of full and info counts for the licence tied to the application type.
        ''' Both desktop variants share one licence, and any other type returns 0.
        ''' </summary>
        Public Shared Function GetLicenseCount(appType As ApplicationTypeEnum) As Integer
            Using dataBL As New LicenseDataBL()
                Dim licenseInfo As AppLicense = Nothing

                Select Case appType
                    Case ApplicationTypeEnum.Desktop_VM
                        licenseInfo = dataBL.GetAppLicense("CynoDor")
                    Case ApplicationTypeEnum.Desktop_RDP
                        licenseInfo = dataBL.GetAppLicense("CynoDor")
                    Case ApplicationTypeEnum.City_VM
                        licenseInfo = dataBL.GetAppLicense("CynoDor_City")
                    Case ApplicationTypeEnum.ESF_VM
                        licenseInfo = dataBL.GetAppLicense("CynoDor_City_F")
                End Select

                If licenseInfo IsNot Nothing Then
                    Return licenseInfo.CountFull + licenseInfo.CountInfo
                End If
            End Using

            Return 0
        End Function

    End Class

    ''' <summary>
    ''' Warning raised when no licence exists for the application or one cannot be created.
    ''' </summary>
    Public Class ExpiredLicenseException
        Inherits WarningException

        Public Sub New(appName As String)
            MyBase.New($"Die Lizenz für die Anwendung {appName.Highlight} ist abgelaufen.{Environment.NewLine}Bitte kontaktieren Sie Ihren Administrator.")
        End Sub
    End Class

    ''' <summary>
    ''' Warning raised when the user declines the licence import dialog.
    ''' </summary>
    Public Class InvalidLicenseException
        Inherits WarningException

        Public Sub New(appName As String)
            MyBase.New($"Die Lizenz für die Anwendung {appName.Highlight} ist ungültig.{Environment.NewLine}Bitte kontaktieren Sie Ihren Administrator.")
        End Sub
    End Class

    ''' <summary>
    ''' Warning raised by CheckLicense when no licence could be granted.
    ''' </summary>
    Public Class InUseLicenseException
        Inherits WarningException

        Public Sub New(appName As String)
            MyBase.New($"Für die Anwendung {appName.Highlight} sind keine freien Lizenzen verfügbar.")
        End Sub
    End Class

End Namespace
