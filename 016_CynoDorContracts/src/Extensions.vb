''' <summary>
''' Extension predicates classify a GIS table type: IsUnset and IsMi test for Unknown and MapInfo,
''' while IsDb returns True for every other value, such as Task, View or Temp.
''' </summary>
Public Module Extensions

	<Runtime.CompilerServices.Extension>
	Public Function IsUnset(tableType As Gis.IGis.TableType) As Boolean
		Return tableType = Gis.IGis.TableType.Unknown
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function IsMi(tblType As Gis.IGis.TableType) As Boolean
		Return tblType = Gis.IGis.TableType.MapInfo
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function IsDb(tblType As Gis.IGis.TableType) As Boolean
		Select Case tblType
			Case Gis.IGis.TableType.MapInfo, Gis.IGis.TableType.Unknown
				Return False
			Case Else
				Return True
		End Select
	End Function

End Module
