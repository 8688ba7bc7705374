''' <summary>
''' Names a table column's metadata keys, tagged by MetaDataEnum with ColumnMetaData and
''' MetaDataTable.Column; unlike table and group keys, none carries a MetaData attribute.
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

	' Names 042 (CynoDor.Project2) uses.
	CompleteFlag
	EditField
	Name
	SearchColumn
	Sort
	TableRelation
	' Names 036 (CynoDor.Management) uses.
	HasHyperlink
	HasFileLink
	HasPictureHeaderLink
	IsForSearchDialog
	IsForFileCard
	IsIncludedInQuery
	IsForHistogramm
	DisplayName
	SequenceNumber
End Enum
