''' <summary>
''' Names the GIS layer shares (031 imports CynoDor.Gis.GisHelper; no part defines it). Module members are reached
''' without qualification in CynoDor.Gis and its namespaces.
''' </summary>
Public Module GisHelper

    ''' <summary>
    ''' MapInfo's selection table.
    ''' </summary>
    Public Const TblSelectionMi As String = MapInfo.Common.SelectionName

    ''' <summary>
    ''' Name a selection made in the database only (no MapInfo selection) goes by.
    ''' </summary>
    Public Const TblSelectionDb As String = "SelectionDb"

    ''' <summary>
    ''' Key column MapInfo adds to DBMS tables it makes mappable (hidden, see BaseDataGis.HiddenColumns).
    ''' </summary>
    Public Const ColMapinfoId As String = "mapinfo_id"

    ''' <summary>
    ''' Temporary MapInfo table a column update is prepared in.
    ''' </summary>
    Public Const TmpPrepareTableName As String = "tmpPrepare"

End Module
