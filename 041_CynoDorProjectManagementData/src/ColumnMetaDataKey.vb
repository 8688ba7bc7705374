''' <summary>
''' No member has a MetaData attribute, so no description or default is declared.
''' </summary>
<MetaDataEnum("ColumnMetaData", MetaDataTable.Column)>
Public Enum ColumnMetaDataKey

	Order

	Search

	[Alias]

	IsLink

	IsFile

	IsPictureHeader

	IsEqualSearch

	Filecard

	IncludeInQuery

End Enum
