''' <summary>
''' Tags group folder metadata keys; its only member is Unknown.
''' </summary>
<MetaDataEnum("GroupFolderMetaData", MetaDataTable.GroupFolder)>
Public Enum GroupFolderMetaDataKey
	Unknown
End Enum
