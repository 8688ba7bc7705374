' Defines View_TableRelation, which lists table relations with their columns, type, join, cascade
' and sort settings. The Table table is joined twice, as SourceTable and DestinationTable, so each
' row shows both table names instead of their IDs. A relation whose table ID has no match is
' dropped.
Imports CynoDor.Data
Imports CynoDor.Data.DataTools

Namespace Views

Public Class ViewTableRelation
	Public Const Name As String = "View_TableRelation"

	Public Shared Function GetInfo() As ViewInfo
		Return New ViewInfo With
		{
			.ViewName = Name,
			.ViewSQL = <v><![CDATA[
				SELECT	SourceTable.Name AS SourceTable, DestinationTable.Name AS DestinationTable, dbo.TableRelation.DestinationColumn, dbo.TableRelation.RelationType, 
						dbo.TableRelation.MultiJoin, dbo.TableRelation.Type, dbo.TableRelation.NoDeleteCascade, dbo.TableRelation.Sort, dbo.TableRelation.CynoDorLinkID, dbo.TableRelation.SourceColumn
				FROM	dbo.TableRelation INNER JOIN
							dbo.[Table] AS SourceTable ON dbo.TableRelation.SourceTableID = SourceTable.TableID INNER JOIN
								dbo.[Table] AS DestinationTable ON dbo.TableRelation.DestinationTableID = DestinationTable.TableID
			]]></v>.Value
		}
	End Function

End Class

End Namespace
