<MetaDataEnum("UserAppData", MetaDataTable.UserAppData)>
Public Enum UserAppDataKey
		LastApplicationType
		''' <summary>
		''' The only attributed key in this enum; its default is the text "False".
		''' </summary>
		<MetaData("Beim Beenden speichern", "Boolean", "False")>
		SaveOnClose
		ManagementStartupTab
		Rights
		UseAlkis
		LicenceType
		MachineName
		DontShowHint
		LastGroupStatus
		InterfaceName
		StartGroupCollection
		LoginMessage
		Message
		UseWindowsLogin
		UserAliasName
		ArchivingFolder
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	AnonymousLogon
	CityComputerName
	CityMonoVector
	IsAllowedForXML
	LastUsed
	MasterPassword
	MonoVector
	UserID
	User_AliasName
	User_ApplicationType
	User_SaveOnClose
	User_Standard_GroupCollection
	' Names 021 (the starter) uses.
	DontUseAliases
	AliasOfUser
	ShowMessage
	MessageText
	' Name 006 (CynoDor.UpdateInstaller, ResetHintWindow) uses.
	FirstStart
	' Names 036 (CynoDor.Management) uses.
	CityLicenceType
	CitylicenceMachinename
	CynoDorProjectRights
	CynoDorProjectUseAlkis
	SetLoginMessage
	UserLicense
	CityUserLicense
	Roam
	' Names 042 (CynoDor.Project2) uses.
	CynoDorCityLicenseType
	CynoDorProjectLicenseType
	DBUserName
	GroupWithOrderNrOpen
	HasOverrideLicense
	HintMessage
	IsShowHintsDisabled
	IsShowHintsEnabled
	IsWinUserRights
	UserState
	userAppData
	' Names 042 (CynoDor.Project2) further uses: the groups last opened, the group collection last used.
	LastOpenGroup
	LastUsedGroupCollection
End Enum
