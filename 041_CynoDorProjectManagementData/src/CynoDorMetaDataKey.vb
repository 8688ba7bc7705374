''' <summary>
''' No member has a MetaData attribute and numbering is implicit, so inserting a member shifts every
''' later value.
''' </summary>
<MetaDataEnum("CynoDorMetaData", MetaDataTable.CynoDor)>
Public Enum CynoDorMetaDataKey
	UseEnhancedRendering

	UseGroupFolders

	ProjectAllUsersMessage ' GEE-10223
	CityAllUsersMessage ' GEE-10223

	FirstLogin ' GEE-1473
	ProxyHost ' GEE-1473
	ProxyPort ' GEE-1473
	ProxyBypassProxyOnLocal ' GEE-1473
	ProxyPassword ' GEE-1473
	ProxyUser ' GEE-1473
	ProxyUserPasswordAuthentication ' GEE-1473

	CustomerName
	CustomerID
	CustomerEMail
	CustomerTelefon
	SuperAdmin

	InternetCitySettings
	IsLocked
	LockMessage
	LockFullLicensesForInfoUsers

	LogoPath
	AppAlias

	Preview

	SyncId
	ShowCityMessage
	ShowProjectMessage


	UseDbSearch ' GEE-9690

	UseAuthSelection

	TeamviewerPath
	EMailServer
	EMailUseSsl
	EMailUser
	EMailPassword
	EMailFrom
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	Customer
	CynoDorLockMessage
	DbUpdate
	ProxySetting
	ProxyServer
	ProxyUseCredentials
	ProxyCredentialUserName
	ProxyCredentialPassword
	' Names 042 (CynoDor.Project2) uses.
	DbVersion
	IsCityAllUsersMessage
	IsProjectAllUsersMessage
	TeamviewerLink
	' Name 042 (CynoDor.Project2, login) reads: the management database awaits its licence.
	CheckLicence
	' Names 021 (the starter) uses.
	IsFirstLogin
	ProjectMessageText
	CityMessageText
End Enum
