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
End Enum
