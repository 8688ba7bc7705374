''' <summary>
''' The values are fixed explicitly at 0 and 1, independent of member order.
''' </summary>
Public Enum TableRelationLoadingOptions
	''' <summary>
	''' Es werden nur die Relationen angezeigt
	''' </summary>
	RelationOnly = 0
	''' <summary>
	''' Die Relationen werden als Grundlage für die Makrogenerierung verwendet
	''' </summary>
	RelationWithMacros = 1
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	None = RelationOnly
	WithMacro = RelationWithMacros
End Enum
