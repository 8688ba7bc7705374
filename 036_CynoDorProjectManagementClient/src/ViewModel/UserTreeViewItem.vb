' Wraps one User entity as a tree-view item and exposes its name, alias, password, licence flags
' and per-application settings to the bound UI. Settings live as key/value UserAppData rows,
' filtered by application name and key. Reads go through GetUserAppDataValueFromKey over the
' loaded collection. Writes go through AddUpdateUserAppData: it updates an existing row and calls
' Save, creates a new row in a separate data store and reloads the User, or deletes the row when
' the value is empty. Validation and licence messages are kept per key in a dictionary that
' SetStatusTexts merges into one text and one colour, while UserPropertyChanged writes each
' changed User field straight to the database.
Imports System.Windows
Imports System.Data.Entity
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared.License
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared
Imports CynoDor.SharedUI.ViewModel
Imports System.ComponentModel
Imports CynoDor.Project.Management.Shared.Extensions.ManagementDataExtensions

Namespace ViewModel
''' <summary>
''' Name and alias are cross-checked through UserNameDisplay and UserAliasDisplay, which keep the
''' last typed text even when validation rejected it, so a rejected value can be applied later once
''' the other field no longer blocks it.
''' </summary>
Public Class UserTreeViewItem
    Inherits BaseTreeViewItem

#Region "members"

    Private Const NoMachineNameGivenText As String = "Für die Arbeitsplatzlizenz ist kein Rechnername eingetragen."
    Private Const NoLicenceSelectedText As String = "Es ist keine Lizenz für Project oder City zugewiesen. Das Anmelden in CynoDor ist somit nicht möglich."

#End Region

    ''' <summary>
    ''' Creates an item with no parent group and no User; only the members that test User.IsNotNull
    ''' give empty results until User is assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New(Nothing, False)
    End Sub

    ''' <summary>
    ''' Assigns through the User property rather than the field so its setter subscribes the change
    ''' handlers and loads the settings rows.
    ''' </summary>
    Public Sub New(pUser As User, parentUserGroup As UserGroupTreeViewItem)
        MyBase.New(parentUserGroup, False)
        User = pUser
    End Sub

#Region "Statustext and Foreground"

    ''' <summary>
    ''' Holds one entry per ExceptionKeyEnums key, so a newer message under the same key replaces
    ''' the older one instead of stacking.
    ''' </summary>
    Private _StatsTextDict As Dictionary(Of Management.Shared.ExceptionKeyEnums, StatusTextInfos)

    Private _statusText As String
    Private _statusForeground As String

    ''' <summary>
    ''' Created on first access, so the dictionary is never Nothing for the status methods.
    ''' </summary>
    Private ReadOnly Property StatustextDict As Dictionary(Of Management.Shared.ExceptionKeyEnums, StatusTextInfos)
        Get
            If _StatsTextDict Is Nothing Then
                _StatsTextDict = New Dictionary(Of Management.Shared.ExceptionKeyEnums, StatusTextInfos)
            End If
            Return _StatsTextDict
        End Get
    End Property

    Public Sub ShowStatusTexts(ex As KeyException)
        ShowStatusTexts(ex.Key, ex.Message, ex.Type)
    End Sub

    ''' <summary>
    ''' Removes the key first and re-adds it only for non-empty text, so passing String.Empty is how
    ''' callers withdraw a message; for example, setting Project back to True passes an empty text
    ''' under LicenceSelection and the warning disappears.
    ''' </summary>
    Public Sub ShowStatusTexts(key As ExceptionKeyEnums, txt As String, typ As ExceptionTypeEnums)
        RemoveStatusTexts(key)
        If txt.IsNotEmpty Then AddStatusTexts(key, txt, typ)
    End Sub

    Public Sub ClearStatusText()
        StatustextDict.Clear()
        SetStatusTexts()
    End Sub

    ''' <summary>
    ''' RemoveStatusTexts normally ran just before, but the ContainsKey branch keeps Add from
    ''' throwing if the key is still present.
    ''' </summary>
    Private Sub AddStatusTexts(key As ExceptionKeyEnums, value As String, type As ExceptionTypeEnums)
        Dim info = New StatusTextInfos(value, type)

        If StatustextDict.ContainsKey(key) Then
            StatustextDict(key) = info
        Else
            StatustextDict.Add(key, info)
        End If

        SetStatusTexts()
    End Sub

    Private Sub RemoveStatusTexts(key As ExceptionKeyEnums)
        If StatustextDict.ContainsKey(key) Then StatustextDict.Remove(key)
        SetStatusTexts()
    End Sub

    ''' <summary>
    ''' Rebuilds the text and colour from the whole dictionary on every change, and each text gets a
    ''' trailing newline, which is why UserStatusbarVisibility trims before testing the length. The
    ''' colour type is taken from the first entry whose type is not None and is upgraded from
    ''' Information to Warning when a later entry is a warning: entries Information then Warning
    ''' give red, and a lone Information gives green.
    ''' </summary>
    Private Sub SetStatusTexts()
        _statusText = ""

        Dim statusTextsType = ExceptionTypeEnums.None
        For Each info In StatustextDict.Values
            _statusText &= info.Text & Environment.NewLine
            If statusTextsType = ExceptionTypeEnums.None Then
                statusTextsType = info.Type
            End If

            If statusTextsType = ExceptionTypeEnums.Information AndAlso info.Type = ExceptionTypeEnums.Warning Then
                statusTextsType = info.Type
            End If
        Next

        ' Information maps to green, Warning to red, and anything else, including an empty
        ' dictionary, to black.
        Select Case statusTextsType

            Case ExceptionTypeEnums.Information
                StatusForegrounds = "green"
            Case ExceptionTypeEnums.Warning
                StatusForegrounds = "red"
            Case Else
                StatusForegrounds = "black"
        End Select

        ' StatusForegrounds is not raised here because its own setter already raised it above.
        RaisePropertyChanged(Function() StatusTexts)
        RaisePropertyChanged(Function() UserStatusbarVisibility)
    End Sub

    Public ReadOnly Property StatusTexts As String
        Get
            Return _statusText
        End Get
    End Property

    ''' <summary>
    ''' Holds a colour name as text for binding; SetStatusTexts is its only writer in this class.
    ''' </summary>
    Public Property StatusForegrounds As String
        Get
            Return _statusForeground
        End Get
        Set(value As String)
            _statusForeground = value
            RaisePropertyChanged("StatusForegrounds")
        End Set
    End Property

#End Region

    Private _user As User

#Region "Properties"

    ''' <summary>
    ''' Overwritten on each read of LoginMessage, so it always mirrors the stored row rather than a
    ''' cached choice.
    ''' </summary>
    Private _loginmessage As Boolean

    ''' <summary>
    ''' Nothing means the stored message has not been read yet; Message fills it on first access.
    ''' </summary>
    Private _message As String

    ''' <summary>
    ''' Reassigning the same instance does nothing. For a new User the setter subscribes to
    ''' PropertyChanged, loads the UserAppData collection when needed, and loads each row's
    ''' application reference, which GetUserAppDataValueFromKey needs to filter by application name.
    ''' </summary>
    Public Property User As User
        Get
            Return _user
        End Get

        Set(value As User)
            If _user Is value Then
                Return
            End If
            _user = value
            If _user IsNot Nothing Then
                AddHandler _user.PropertyChanged, AddressOf UserPropertyChanged
                ' AssociationChanged is hooked only when this setter loads the collection itself,
                ' so a User whose rows were already loaded gets no such handler from here.
                If Not _user.UserAppData.IsLoaded Then
                    _user.UserAppData.Load()
                    AddHandler _user.UserAppData.AssociationChanged, AddressOf UserAppData_AssociationChanged
                End If
                For Each uad In _user.UserAppData
                    uad.CynoDorApplicationReference.LazyLoad()
                Next
                ' Seeds the display copies from the stored values so the name/alias cross-check
                ' starts consistent; reading UserAliasName here also clears any NameAlias status
                ' text.
                UserAliasDisplay = UserAliasName
                UserNameDisplay = Name
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only an item without a parent group shows the checkbox.
    ''' </summary>
    Public ReadOnly Property CheckboxVisibility As Visibility
        Get
            If Parent Is Nothing Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public Property Description As String
        Get
            Return If(User.IsNotNull, User.Description, "")
        End Get
        Set(ByVal value As String)
            If User.IsNotNull Then User.Description = value
        End Set
    End Property

    ''' <summary>
    ''' Writing User.Project also triggers UserPropertyChanged, which saves the flag. The licence
    ''' warning is shown while both Project and City are False and withdrawn otherwise.
    ''' </summary>
    Public Property Project As Boolean
        Get
            Return User.Project
        End Get
        Set(ByVal value As Boolean)
            User.Project = value
            RaisePropertyChanged(Function() Project)

            If Project = False And City = False Then
                ShowStatusTexts(ExceptionKeyEnums.LicenceSelection, NoLicenceSelectedText, ExceptionTypeEnums.Warning)
                IsNoLicenceSelected = True
            Else
                ShowStatusTexts(ExceptionKeyEnums.LicenceSelection, String.Empty, ExceptionTypeEnums.None)
                IsNoLicenceSelected = False
            End If

            ' IsNoLicenceSelected changes only after ShowStatusTexts has run, so
            ' UserStatusbarVisibility is raised again here to pick up the new flag.
            RaisePropertyChanged("StatusForegrounds")
            RaisePropertyChanged("StatusTexts")
            RaisePropertyChanged("UserStatusbarVisibility")
        End Set
    End Property

    ''' <summary>
    ''' Packs two stored settings into one number: ProjectRights plus 2 when UseAlkis is set.
    ''' Setting 3 stores UseAlkis True and ProjectRights 1, and reading gives 1 + 2 = 3; setting 1
    ''' stores UseAlkis False and ProjectRights 1. A value survives the round trip only while
    ''' ProjectRights is 0 or 1.
    ''' </summary>
    Public Property Rights As Integer
        Get
            Dim rightsValue = ProjectRights
            If UseAlkis Then rightsValue += 2
            Return rightsValue
        End Get
        Set(value As Integer)
            UseAlkis = value >= 2
            If value >= 2 Then value -= 2
            ProjectRights = value
        End Set
    End Property

    ''' <summary>
    ''' A missing or non-numeric stored text leaves TryParse's output at 0.
    ''' </summary>
    Private Property ProjectRights As Integer
        Get
            Dim value As Integer
            Integer.TryParse(GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorProject, UserAppDataKey.CynoDorProjectRights), value)
            Return value
        End Get
        Set(value As Integer)
            AddUpdateUserAppData(ApplicationNameKey.CynoDorProject, UserAppDataKey.CynoDorProjectRights, CStr(value))
        End Set
    End Property

    ''' <summary>
    ''' Stored as CStr of the Boolean ("True" or "False"); a missing or unparsable row reads as
    ''' False.
    ''' </summary>
    Private Property UseAlkis As Boolean
        Get
            Dim rights As Boolean
            Boolean.TryParse(GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorProject, UserAppDataKey.CynoDorProjectUseAlkis), rights)
            Return rights
        End Get
        Set(value As Boolean)
            AddUpdateUserAppData(ApplicationNameKey.CynoDorProject, UserAppDataKey.CynoDorProjectUseAlkis, CStr(value))
        End Set
    End Property

    ''' <summary>
    ''' Reads an empty string when no row exists; assigning an empty string deletes the row through
    ''' AddUpdateUserAppData.
    ''' </summary>
    Public Property InterfaceName As String
        Get
            Return GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorProject, UserAppDataKey.InterfaceName)
        End Get
        Set(value As String)
            AddUpdateUserAppData(ApplicationNameKey.CynoDorProject, UserAppDataKey.InterfaceName, value)
        End Set
    End Property

    Public Property StartGroupCollection As String
        Get
            Return GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorProject, UserAppDataKey.StartGroupCollection)
        End Get
        Set(value As String)
            AddUpdateUserAppData(ApplicationNameKey.CynoDorProject, UserAppDataKey.StartGroupCollection, value)
        End Set
    End Property

    ''' <summary>
    ''' ConvertTo falls back to False when the stored text is missing or does not convert.
    ''' </summary>
    Public Property LoginMessage As Boolean
        Get
            _loginmessage = GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorProject, UserAppDataKey.SetLoginMessage).ConvertTo(Of Boolean)(False)
            Return _loginmessage
        End Get
        Set(value As Boolean)
            AddUpdateUserAppData(ApplicationNameKey.CynoDorProject, UserAppDataKey.SetLoginMessage, CStr(value))
            RaisePropertyChanged(Function() LoginMessage)
        End Set
    End Property

    ''' <summary>
    ''' The getter reads storage once and then serves the cache. The setter writes storage only when
    ''' the text differs from the cache, but always raises the notification.
    ''' </summary>
    Public Property Message As String
        Get
            If _message Is Nothing Then _message = GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorStartWindow, UserAppDataKey.Message)
            Return _message
        End Get
        Set(value As String)
            If _message <> value Then
                _message = value
                AddUpdateUserAppData(ApplicationNameKey.CynoDorStartWindow, UserAppDataKey.Message, value)
            End If
            RaisePropertyChanged(Function() Message)
        End Set
    End Property

    ''' <summary>
    ''' Guard against the Name and UserAliasName setters correcting each other in a loop; while it
    ''' is True they skip the mutual correction and pass False as the second argument of the
    ''' Validate calls.
    ''' </summary>
    Private Property CorrectingAliasOrName As Boolean = False
    ''' <summary>
    ''' Last alias the user typed, kept even when ValidateAliasName rejected it.
    ''' </summary>
    Private Property UserAliasDisplay As String
    ''' <summary>
    ''' Each read clears the NameAlias status text before returning the stored alias.
    ''' </summary>
    Public Property UserAliasName As String
        Get
            RemoveStatusTexts(ExceptionKeyEnums.NameAlias)
            Return GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorStartWindow, UserAppDataKey.UserAliasName)
        End Get
        Set(value As String)
            ' After validating the typed alias, a name that was rejected earlier may be applied
            ' now. If the stored alias equals the last typed name, and that name differs from both
            ' the new alias and the stored name, it is applied under the guard. For example, with
            ' name Bob and alias Max, a rejected attempt to type name Max leaves UserNameDisplay
            ' at Max; typing alias Tom then sets Name to Max before Tom is stored.
            Try
                UserAliasDisplay = value
                User.ValidateAliasName(value, Not CorrectingAliasOrName)

                If UserNameDisplay.IsEqual(UserAliasName, True) Then
                    If Not CorrectingAliasOrName And
                        Not UserNameDisplay.IsEqual(value, True) And
                        Not UserNameDisplay.IsEqual(Name, True) Then
                        CorrectingAliasOrName = True
                        Name = UserNameDisplay
                        CorrectingAliasOrName = False
                    End If

                End If

                ' A valid alias withdraws both name/alias messages, including one raised earlier
                ' by the Name setter.
                ShowStatusTexts(ExceptionKeyEnums.NameAlias, String.Empty, ExceptionTypeEnums.Warning)
                ShowStatusTexts(ExceptionKeyEnums.NameEqualsAlias, String.Empty, ExceptionTypeEnums.Warning)
            Catch ex As KeyException
                'Wenn der gleiche Text eingetragen wurde, aber trotzdem noch ein Fehler angezeigt wird: 
                'löschen
                Dim showException = True

                ' The alias was rejected. If it equals the stored name and a different name is
                ' pending, the pending name is applied and the error swallowed, which lets a swap
                ' go through: with name Bob and alias Max, a rejected attempt to type name Max,
                ' followed by typing alias Bob, sets Name to Max and then stores alias Bob.
                If Name.IsEqual(value, True) Then

                    If Not CorrectingAliasOrName And
                        Not UserNameDisplay.IsEqual(value, True) And
                        Not UserNameDisplay.IsEqual(Name, True) Then
                        CorrectingAliasOrName = True
                        Name = UserNameDisplay
                        CorrectingAliasOrName = False
                        showException = False
                    End If

                End If

                ' On rethrow the alias is not stored and its message stays in the status text.
                If showException Then
                    ShowStatusTexts(ex)
                    Throw
                End If
            End Try

            ' An empty alias deletes the stored row instead of saving blank text.
            AddUpdateUserAppData(ApplicationNameKey.CynoDorStartWindow, UserAppDataKey.UserAliasName, value)
            RaisePropertyChanged(Function() UserAliasName)
        End Set
    End Property

    ''' <summary>
    ''' Also raises UserAliasName so the bound alias is read again, which clears its NameAlias
    ''' message.
    ''' </summary>
    Public Property UseWindowsLogin As Boolean
        Get
            Dim use As Boolean
            Boolean.TryParse(GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorProject, UserAppDataKey.UseWindowsLogin), use)
            Return use
        End Get
        Set(value As Boolean)
            AddUpdateUserAppData(ApplicationNameKey.CynoDorProject, UserAppDataKey.UseWindowsLogin, CStr(value))
            RaisePropertyChanged(Function() UseWindowsLogin)
            RaisePropertyChanged(Function() UserAliasName)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True when no row exists; a stored text other than a Boolean literal makes
    ''' Boolean.Parse throw.
    ''' </summary>
    Public Property SaveOnClose As Boolean
        Get
            Dim saveOnCloseValue = GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorStartWindow, UserAppDataKey.SaveOnClose)

            Dim save = True
            If Not String.IsNullOrEmpty(saveOnCloseValue) Then
                save = Boolean.Parse(saveOnCloseValue)
            End If
            Return save
        End Get
        Set(value As Boolean)
            AddUpdateUserAppData(ApplicationNameKey.CynoDorStartWindow, UserAppDataKey.SaveOnClose, CStr(value))
        End Set
    End Property

    ''' <summary>
    ''' Plain auto-property without notification; its writers raise UserStatusbarVisibility
    ''' themselves.
    ''' </summary>
    Public Property IsNoLicenceSelected As Boolean

    Public Property IsNoMachineNameGiven As Boolean

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so the bar shows for a missing machine name only while
    ''' the type needs one (type 0), for a missing licence, or whenever any status text remains
    ''' after trimming.
    ''' </summary>
    Public ReadOnly Property UserStatusbarVisibility As Visibility
        Get
            If (CityMachineNameEnabled AndAlso IsNoMachineNameGiven OrElse IsNoLicenceSelected) OrElse (StatusTexts.Trim.Length > 0) Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    ''' <summary>
    ''' Writes User.City (saved by UserPropertyChanged) and resets the licence type to 1 through its
    ''' property, which clears the City messages and, when the type changes, the machine name. When
    ''' City is switched off, both City rows are then emptied, which deletes them.
    ''' </summary>
    Public Property City As Boolean
        Get
            Return User.City
        End Get
        Set(ByVal value As Boolean)
            User.City = value
            CityLicenseType = 1
            If value = False Then
                AddUpdateUserAppData(ApplicationNameKey.CynoDorCity, UserAppDataKey.CityLicenceType, "")
                AddUpdateUserAppData(ApplicationNameKey.CynoDorCity, UserAppDataKey.CitylicenceMachinename, "")
            End If

            RaisePropertyChanged(Function() City)

            If Project = False And City = False Then
                ShowStatusTexts(ExceptionKeyEnums.LicenceSelection, NoLicenceSelectedText, ExceptionTypeEnums.Warning)
                IsNoLicenceSelected = True
            Else
                ShowStatusTexts(ExceptionKeyEnums.LicenceSelection, String.Empty, ExceptionTypeEnums.None)
                IsNoLicenceSelected = False
            End If

            RaisePropertyChanged("StatusForegrounds")
            RaisePropertyChanged("StatusTexts")
            RaisePropertyChanged("UserStatusbarVisibility")
        End Set
    End Property

    ''' <summary>
    ''' Refreshed by every read of CityLicenseType; the setter compares against it, so before any
    ''' read it is 0.
    ''' </summary>
    Private _cityLicenseType As Integer
    ''' <summary>
    ''' Each read parses the stored type with -1 as the fallback. A negative result becomes 1 and is
    ''' written back, so the first read for a user without a row creates one holding 1; type 0 is
    ''' the one that needs a machine name.
    ''' </summary>
    Public Property CityLicenseType As Integer
        Get

            _cityLicenseType = GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorCity, UserAppDataKey.CityLicenceType).ConvertTo(Of Integer)(-1)
            If _cityLicenseType < 0 Then
                _cityLicenseType = 1
                AddUpdateUserAppData(ApplicationNameKey.CynoDorCity, UserAppDataKey.CityLicenceType, CStr(_cityLicenseType))
            End If

            Return _cityLicenseType
        End Get
        Set(value As Integer)
            ' Clears the three City messages, then acts only when the value differs from the last
            ' read. Type 1 drops the machine name row and flag; any other type flags a missing
            ' machine name and checks the licence count, which can throw before the new type is
            ' stored.
            Try
                ShowStatusTexts(ExceptionKeyEnums.CityLicense, String.Empty, ExceptionTypeEnums.None)
                ShowStatusTexts(ExceptionKeyEnums.CityWorkstationCount, String.Empty, ExceptionTypeEnums.None)
                ShowStatusTexts(ExceptionKeyEnums.CityMachineName, String.Empty, ExceptionTypeEnums.None)

                If value <> _cityLicenseType Then

                    If value = 1 Then
                        AddUpdateUserAppData(ApplicationNameKey.CynoDorCity, UserAppDataKey.CitylicenceMachinename, "")
                        IsNoMachineNameGiven = False
                    Else
                        If String.IsNullOrEmpty(CityMachineName) Then
                            ShowStatusTexts(ExceptionKeyEnums.CityMachineName, NoMachineNameGivenText, ExceptionTypeEnums.Warning)
                            IsNoMachineNameGiven = True
                        Else
                            IsNoMachineNameGiven = False
                        End If

                        ' Runs before this user's new type is written, so the count covers other
                        ' users only: with 3 licences and 3 users already at type 0, a fourth user
                        ' raises InUseLicenseException.
                        CheckCityWorkstationCount()
                    End If

                End If

                AddUpdateUserAppData(ApplicationNameKey.CynoDorCity, UserAppDataKey.CityLicenceType, CStr(value))

            Catch ex As Exception
                If ex.GetType Is GetType(InUseLicenseException) Then
                    ShowStatusTexts(ExceptionKeyEnums.CityLicense, ex.Message, ExceptionTypeEnums.Warning)
                    Throw
                End If
                Fehler.Message.Show(ex)
            End Try
            RaisePropertyChanged("CityLicenseType")
            RaisePropertyChanged("CityMachineNameEnabled")
            RaisePropertyChanged("UserStatusbarVisibility")
        End Set
    End Property

    Private _cityMachineName As String
    ''' <summary>
    ''' Reading this goes through the CityLicenseType getter, so it can create the type row with
    ''' value 1.
    ''' </summary>
    Public ReadOnly Property CityMachineNameEnabled As Boolean
        Get
            Return CityLicenseType = 0
        End Get
    End Property

    ''' <summary>
    ''' Cached after the first read; Nothing means storage has not been read yet.
    ''' </summary>
    Public Property CityMachineName As String
        Get
            If _cityMachineName Is Nothing Then
                _cityMachineName = GetUserAppDataValueFromKey(ApplicationNameKey.CynoDorCity, UserAppDataKey.CitylicenceMachinename)
            End If

            Return _cityMachineName
        End Get
        Set(value As String)
            _cityMachineName = value
            If String.IsNullOrEmpty(value.Trim) Then
                IsNoMachineNameGiven = True
                ShowStatusTexts(ExceptionKeyEnums.CityMachineName, NoMachineNameGivenText, ExceptionTypeEnums.Warning)
            Else
                IsNoMachineNameGiven = False
                ShowStatusTexts(ExceptionKeyEnums.CityMachineName, String.Empty, ExceptionTypeEnums.None)

                Try
                    AddUpdateUserAppData(ApplicationNameKey.CynoDorCity, UserAppDataKey.CitylicenceMachinename, value)
                Catch ex As Exception
                    Fehler.Message.Show(ex)
                End Try
            End If

            RaisePropertyChanged("CityMachineName")
            RaisePropertyChanged("UserStatusbarVisibility")
        End Set
    End Property

#End Region

#Region "Properties - Address"
    ''' <summary>
    ''' Raised by UserPropertyChanged with the lower-cased column property name, for example
    ''' "addresscolumn3".
    ''' </summary>
    Public Event AddressValueChanged(ByVal colName As String)
#End Region

#Region "Command - Project Management Execute Logic"

    ''' <summary>
    ''' Writes each change on the User entity straight through. A fresh business-layer store loads
    ''' the database copy by UserID, copies only the changed field (matched by lower-cased property
    ''' name) and saves. A property name outside the listed cases still reaches SaveChanges with
    ''' nothing copied.
    ''' </summary>
    Private Sub UserPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Using dataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
            Dim dbUser = dataStoreBL.GetUser(Me.User.UserID)
            Select Case e.PropertyName.ToLower
                Case "name"
                    dbUser.Name = Me.User.Name
                Case "password"
                    dbUser.Password = Me.User.Password

                Case "description"
                    dbUser.Description = Me.User.Description

                Case "admin"
                    dbUser.Admin = Me.User.Admin

                Case "project"
                    dbUser.Project = Me.User.Project

                Case "city"
                    dbUser.City = Me.User.City

                Case "addresscolumn1"
                    dbUser.AddressColumn1 = Me.User.AddressColumn1
                Case "addresscolumn2"
                    dbUser.AddressColumn2 = Me.User.AddressColumn2
                Case "addresscolumn3"
                    dbUser.AddressColumn3 = Me.User.AddressColumn3
                Case "addresscolumn4"
                    dbUser.AddressColumn4 = Me.User.AddressColumn4
                Case "addresscolumn5"
                    dbUser.AddressColumn5 = Me.User.AddressColumn5
                Case "addresscolumn6"
                    dbUser.AddressColumn6 = Me.User.AddressColumn6
                Case "addresscolumn7"
                    dbUser.AddressColumn7 = Me.User.AddressColumn7
                Case "addresscolumn8"
                    dbUser.AddressColumn8 = Me.User.AddressColumn8
                Case "addresscolumn9"
                    dbUser.AddressColumn9 = Me.User.AddressColumn9
                Case "addresscolumn10"
                    dbUser.AddressColumn10 = Me.User.AddressColumn10
                Case "addresscolumn11"
                    dbUser.AddressColumn11 = Me.User.AddressColumn11
                Case "addresscolumn12"
                    dbUser.AddressColumn12 = Me.User.AddressColumn12
                Case "addresscolumn13"
                    dbUser.AddressColumn13 = Me.User.AddressColumn13
                Case "addresscolumn14"
                    dbUser.AddressColumn14 = Me.User.AddressColumn14
                Case "addresscolumn15"
                    dbUser.AddressColumn15 = Me.User.AddressColumn15
                Case "addresscolumn16"
                    dbUser.AddressColumn16 = Me.User.AddressColumn16
                Case "addresscolumn17"
                    dbUser.AddressColumn17 = Me.User.AddressColumn17
                Case "addresscolumn18"
                    dbUser.AddressColumn18 = Me.User.AddressColumn18
                Case "addresscolumn19"
                    dbUser.AddressColumn19 = Me.User.AddressColumn19
                Case "addresscolumn20"
                    dbUser.AddressColumn20 = Me.User.AddressColumn20
            End Select
            dataStoreBL.SaveChanges()
            If e.PropertyName.StartsWithIC("addresscolumn") Then
                RaiseEvent AddressValueChanged(e.PropertyName.ToLower())
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Compares the notification name exactly as written, case-sensitively; for a matching name and
    ''' a type above 0 the machine name is emptied, which also raises the missing-name warning.
    ''' </summary>
    Private Sub UserTreeViewItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        Select Case e.PropertyName
            Case "CityLicenceType"
                If (CityLicenseType > 0) Then CityMachineName = ""
        End Select
    End Sub

    ''' <summary>
    ''' Also handles the base class's SaveChanges event and works on a fresh data store. Added users
    ''' are attached; Deleted users are looked up by UserID and deleted there, with First throwing
    ''' if none exists. The Modified case does nothing, since field changes reach the database
    ''' through UserPropertyChanged.
    ''' </summary>
    Public Overrides Sub Save() Handles Me.SaveChanges
        If User IsNot Nothing Then
            Using dataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                If Not User.EntityState = EntityState.Unchanged Then
                    Select Case User.EntityState
                        Case EntityState.Added
                            dataStore.AddToUser(User)
                        Case EntityState.Deleted
                            Dim s = From u In dataStore.User
                                    Where u.UserID = User.UserID
                                    Select u
                            dataStore.DeleteObject(s.First)

                        Case EntityState.Modified

                    End Select
                End If

                ' Copies the value of each modified settings row onto its database counterpart
                ' found by UserAppDataID; rows missing there are skipped, and one SaveChanges
                ' commits everything.
                For Each uad In User.UserAppData
                    If uad.EntityState = EntityState.Modified Then

                        Dim suad = (From u In dataStore.UserAppData
                                    Where u.UserAppDataID = uad.UserAppDataID
                                    Select u).FirstOrDefault

                        If Not suad Is Nothing Then
                            suad.Value = uad.Value
                        End If

                    End If
                Next

                dataStore.SaveChanges()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Mirrors changes in the loaded settings collection into the database through a separate
    ''' store. Add inserts a copy only when exactly one user with the id exists; Remove deletes rows
    ''' with the same UserAppDataID; Refresh does nothing. Errors are displayed, not rethrown.
    ''' </summary>
    Private Sub UserAppData_AssociationChanged(sender As Object, e As CollectionChangeEventArgs)
        Try

            Dim uad = CType(e.Element, UserAppData)
            Using dataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                Select Case e.Action

                    Case System.ComponentModel.CollectionChangeAction.Add
                        Dim us2 = From u In dataStore.User
                                  Where u.UserID = uad.User.UserID
                                  Select u

                        If us2.Count = 1 Then
                            Dim dbUser = us2.First
                            ' The copy gets a new Guid, so the database row's id differs from the
                            ' in-memory element's id.
                            Dim uadNew = UserAppData.CreateUserAppData(Guid.NewGuid, uad.Key, uad.Value)

                            Dim ga2ga = From ga In dataStore.CynoDorApplication
                                       Where ga.CynoDorApplicationID = uad.CynoDorApplication.CynoDorApplicationID
                                       Select ga
                            Dim app = ga2ga.First
                            uadNew.User = dbUser
                            uadNew.CynoDorApplication = app

                            dataStore.AddToUserAppData(uadNew)
                        End If
                    Case System.ComponentModel.CollectionChangeAction.Refresh

                    Case System.ComponentModel.CollectionChangeAction.Remove
                        Dim uaDs = From a In dataStore.UserAppData
                                   Where a.UserAppDataID = uad.UserAppDataID
                                   Select a

                        For Each u In uaDs
                            dataStore.DeleteObject(u)
                        Next
                End Select

                dataStore.SaveChanges()
            End Using
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The enum overloads use the member names as text, so stored keys and application names must
    ''' equal the enum members' ToString.
    ''' </summary>
    Private Function GetUserAppDataValueFromKey(appName As ApplicationNameKey, key As UserAppDataKey) As String
        Return GetUserAppDataValueFromKey(appName.ToString, key.ToString)
    End Function

    Private Function GetUserAppDataValueFromKey(appName As String, key As String) As String
        ' This filters on CynoDorApplication.Name, which needs the reference loaded, as the User
        ' setter does. With no match it returns an empty string, and with duplicates the first one
        ' wins.
        Dim uads = From uad In User.UserAppData
                    Where uad.Key = key AndAlso uad.CynoDorApplication.Name = appName
                    Select uad.Value
        Return If(uads.Count > 0, uads.First, String.Empty)
    End Function

    Private Sub AddUpdateUserAppData(appName As ApplicationNameKey, key As UserAppDataKey, value As String)
        AddUpdateUserAppData(appName.ToString, key.ToString, value)
    End Sub

    ''' <summary>
    ''' An empty or Nothing value deletes the row. A row already in the loaded collection is changed
    ''' in memory and persisted by Save, which copies modified row values. Otherwise a new row is
    ''' created against the database copies of the user and application, where First throws if
    ''' either is absent; every exception here is displayed and swallowed.
    ''' </summary>
    Private Sub AddUpdateUserAppData(appName As String, key As String, value As String)

        Try
            If String.IsNullOrEmpty(value) Then
                DeleteUserAppData(appName, key)
            Else


                Dim uads = From uad In User.UserAppData
                           Where uad.CynoDorApplication.Name = appName AndAlso uad.Key = key
                           Select uad

                If uads.Count > 0 Then
                    uads.First.Value = value
                    Save()
                Else
                    Using dataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                        Dim u = (From u2 In dataStore.User Where u2.UserID = User.UserID Select u2).First
                        Dim ga = (From ga2 In dataStore.CynoDorApplication
                                  Where ga2.Name = appName
                                  Select ga2).First
                        Dim newUad = UserAppData.CreateUserAppData(Guid.NewGuid, key, value)
                        newUad.CynoDorApplication = ga
                        newUad.User = u
                        dataStore.AddToUserAppData(newUad)
                        dataStore.SaveChanges()

                        ' Assigning Nothing first means the setter's same-instance check cannot
                        ' skip reloading the collection, which must now include the new row.
                        User = Nothing
                        User = u

                    End Using
                End If
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When the business layer reports a deletion, the User is replaced by a freshly loaded copy so
    ''' the removed row no longer appears in the collection.
    ''' </summary>
    Private Sub DeleteUserAppData(appName As String, key As String)
        Using dataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
            If UserAppDataBL.DeleteUserAppData(User, appName, key) Then
                User = dataStoreBL.GetUser(Me.User.UserID)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Counts settings rows of all users under the City application whose licence type is "0" and
    ''' throws when that count reaches the licensed count; with a licence count of 0, every call
    ''' throws.
    ''' </summary>
    Private Sub CheckCityWorkstationCount()
        Dim cnt As Integer = 0
        Dim licCnt As Integer = 0
        Using dataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
            Dim appName = ApplicationNameKey.CynoDorCity.ToString
            Dim key = UserAppDataKey.CityLicenceType.ToString
            cnt = (From uad In dataStore.UserAppData
                   Where uad.CynoDorApplication.Name = appName AndAlso
                   uad.Key = key AndAlso
                   uad.Value = "0"
                   Select uad).Count

        End Using
        licCnt = LicenseBL.GetLicenseCount(ApplicationTypeEnum.eCynoDorCity)
        If cnt >= licCnt Then
            Throw New InUseLicenseException("CynoDor City")
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the licence-selection and machine-name flags and messages from the stored state,
    ''' for use outside the setters.
    ''' </summary>
    Public Sub CheckLicenceConflicts()

        If Project = False AndAlso City = False Then
            ShowStatusTexts(ExceptionKeyEnums.LicenceSelection, NoLicenceSelectedText, ExceptionTypeEnums.Warning)
            IsNoLicenceSelected = True
        Else
            IsNoLicenceSelected = False
            If CityMachineNameEnabled AndAlso String.IsNullOrEmpty(CityMachineName) Then
                ShowStatusTexts(ExceptionKeyEnums.CityMachineName, NoMachineNameGivenText, ExceptionTypeEnums.Warning)
                IsNoMachineNameGiven = True
            Else
                ShowStatusTexts(ExceptionKeyEnums.CityMachineName, String.Empty, ExceptionTypeEnums.None)
                IsNoMachineNameGiven = False
            End If
        End If
    End Sub

#End Region

#Region "Properties - TreeViewItemViewModel"

    Public Overrides Property Order As Integer

    Public Overrides ReadOnly Property Hierarchy As Integer
        Get
            Return 3
        End Get
    End Property

    ''' <summary>
    ''' Last name the user typed, kept even when ValidateName rejected it.
    ''' </summary>
    Private Property UserNameDisplay As String
    ''' <summary>
    ''' Name here still returns the stored name, because User.Name is assigned only at the end.
    ''' After a successful validation, a pending alias equal to the stored name is applied: with
    ''' name Bob and alias Max, a rejected attempt to type alias Bob leaves UserAliasDisplay at Bob;
    ''' typing name Tom then stores alias Bob before the name becomes Tom.
    ''' </summary>
    Public Overrides Property Name As String
        Get
            Return If(User.IsNotNull, User.Name, "")
        End Get

        Set(value As String)
            UserNameDisplay = value
            If User.IsNotNull Then
                Try
                    User.ValidateName(value, Not CorrectingAliasOrName)
                    ShowStatusTexts(ExceptionKeyEnums.NameValid, String.Empty, ExceptionTypeEnums.Warning)

                    ShowStatusTexts(ExceptionKeyEnums.NameEqualsAlias, String.Empty, ExceptionTypeEnums.Warning)

                    If Name.IsEqual(UserAliasDisplay, True) Then

                        If Not CorrectingAliasOrName And
                           Not UserAliasDisplay.IsEqual(value, True) And
                           Not UserAliasDisplay.IsEqual(UserAliasName, True) Then
                            CorrectingAliasOrName = True
                            UserAliasName = UserAliasDisplay
                            CorrectingAliasOrName = False
                        End If

                    End If

                Catch ex As KeyException
                    'Wenn der gleiche Text eingetragen wurde, aber trotzdem noch ein Fehler angezeigt wird: 
                    'löschen
                    Dim showException = True

                    ' The name was rejected. If it equals the stored alias and a different alias
                    ' is pending, that alias is applied and the error swallowed, completing a swap
                    ' of name and alias.
                    If UserAliasName.IsEqual(value, True) Then

                        If Not CorrectingAliasOrName And
                           Not UserAliasDisplay.IsEqual(value, True) And
                           Not UserAliasDisplay.IsEqual(UserAliasName, True) Then
                            CorrectingAliasOrName = True
                            UserAliasName = UserAliasDisplay
                            CorrectingAliasOrName = False
                            showException = False
                        End If

                    End If

                    If showException Then
                        ShowStatusTexts(ex)
                        Throw
                    End If
                End Try

                ' Stored trimmed; the User's change notification then writes it to the database
                ' through UserPropertyChanged.
                User.Name = value.Trim
                RaisePropertyChanged(Function() Name)
            End If
        End Set
    End Property

    ''' <summary>
    ''' ValidatePassword runs before the trimmed value is stored, so a rejected password propagates
    ''' to the caller and leaves the old one in place; without a User the setter does nothing.
    ''' </summary>
    Public Property Password As String
        Get
            Return If(User.IsNotNull, User.Password, "")
        End Get

        Set(value As String)
            If User.IsNotNull Then
                User.ValidatePassword(value)
                User.Password = value.Trim
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Id As Guid
        Get
            Return User.UserID
        End Get
    End Property

    ''' <summary>
    ''' Plain backing field, independent of the UserAliasName setting stored in the settings rows.
    ''' </summary>
    Private _AliasName As String = String.Empty
    Public Overrides Property AliasName As String
        Get
            Return _AliasName
        End Get
        Set(value As String)
            _AliasName = value
        End Set
    End Property

    Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
        'nicht implementiert
    End Sub

#End Region

    ''' <summary>
    ''' Immutable pair of message text and type; a new instance replaces the old one whenever a
    ''' key's message changes.
    ''' </summary>
    Private Class StatusTextInfos

        Public Sub New(textValue As String, typeValue As ExceptionTypeEnums)
            _Text = textValue
            _Type = typeValue
        End Sub

        Public ReadOnly Property Text As String

        Public ReadOnly Property Type As ExceptionTypeEnums

    End Class

End Class
End Namespace
