' Builds the schema for a style table whose name the caller supplies, so the same layout can be
' created under more than one table name. GetTabInfo adds fixed columns at explicit positions 0 to
' 22, including an auto-value integer StyleID that becomes the primary key and a geometry column.
' It then appends wertColCount pairs of value columns whose names come from format templates. The
' Col constants give the fixed column names, while ColWertX and ColWertXSpalte are templates that
' need a number formatted into them before use.
Imports CynoDor.Data
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools

Namespace Tables

Public Class DeveloperStyles

  ''' <summary>
  ''' Unlike the other table classes here, there is no TableName constant; the name comes only from
  ''' the GetTabInfo argument.
  ''' </summary>
  Public Const ColObjekttyp As String = "Objekttyp"
  Public Const ColZielebene As String = "Zielebene"

  Public Const ColSymbolUnit As String = "SymbolUnit"
  Public Const ColZellAnker As String = "ZellAnker"
  Public Const ColBreite As String = "Breite"
  Public Const ColHoehe As String = "Hoehe"
  Public Const ColShowUpdateDialog As String = "ShowUpdateDialog"
  Public Const ColIcon As String = "Icon"

  Public Const ColStyleID As String = "StyleID"

  Public Const ColSpGeometry As String = "SP_GEOMETRY"
  Public Const ColMiStyle As String = "MI_STYLE"

  Public Const ColName As String = "Name"
  Public Const ColNameSpalte As String = "NameSpalte"
  Public Const ColNameKey As String = "NameKey"
  Public Const ColNameKeySpalte As String = "NameKeySpalte"
  Public Const ColGruppe As String = "Gruppe"
  Public Const ColGruppeSpalte As String = "GruppeSpalte"
  Public Const ColGruppeKey As String = "GruppeKey"
  Public Const ColGruppeKeySpalte As String = "GruppeKeySpalte"
  Public Const ColZellpfad As String = "Zellpfad"
  Public Const ColZellpfadSpalte As String = "ZellpfadSpalte"
  Public Const ColZellname As String = "Zellname"
  Public Const ColZellnameSpalte As String = "ZellnameSpalte"

  ''' <summary>
  ''' These are composite format strings: String.Format(ColWertX, 3) yields "Wert3" and
  ''' String.Format(ColWertXSpalte, 3) yields "Wert3Spalte".
  ''' </summary>
  Public Const ColWertX As String = "Wert{0}"
  Public Const ColWertXSpalte As String = "Wert{0}Spalte"

  ''' <summary>
  ''' Used as the default for wertColCount. GetTabInfo does not enforce it, and because its loop
  ''' starts at 1, a count of 0 or less adds no Wert columns.
  ''' </summary>
  Public Const MinWertColCount As Integer = 2

  ''' <summary>
  ''' Positions are set explicitly on every column. The column count is 23 plus 2 times
  ''' wertColCount, so the default of 2 gives 27 columns at positions 0 to 26.
  ''' </summary>
  Public Shared Function GetTabInfo(tableName As String, Optional wertColCount As Integer = MinWertColCount) As TableInfo

    Dim tabInfo As New TableInfo
    tabInfo.TableName = tableName

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColObjekttyp, .Position = 0, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColZielebene, .Position = 1, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSymbolUnit, .Position = 2, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColZellAnker, .Position = 3, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColBreite, .Position = 4, .DataTypeFullName = GetType(Double).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColHoehe, .Position = 5, .DataTypeFullName = GetType(Double).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColShowUpdateDialog, .Position = 6, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIcon, .Position = 7, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})

    ' StyleID is an integer with AutoValue and no AllowNull. It is held in colInfo, typed as the
    ' concrete class, so it can be handed to NewPrimaryKeyIndex at the end.
    Dim colInfo As CynoDor.Data.DataTools.ColumnInfo = New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColStyleID, .Position = 8, .DataTypeFullName = GetType(Integer).FullName, .AutoValue = True}

    tabInfo.ColumnInfos.Add(colInfo)
    ' Unlike every other column, the type here is the literal "geometry" rather than the FullName
    ' of a .NET type.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSpGeometry, .Position = 9, .DataTypeFullName = "geometry", .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMiStyle, .Position = 10, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = True})
    ' The columns from Name to ZellnameSpalte come in pairs: each value column is followed by a
    ' 32-character Spalte column at the next position.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .Position = 11, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColNameSpalte, .Position = 12, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColNameKey, .Position = 13, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColNameKeySpalte, .Position = 14, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGruppe, .Position = 15, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGruppeSpalte, .Position = 16, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGruppeKey, .Position = 17, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGruppeKeySpalte, .Position = 18, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColZellpfad, .Position = 19, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColZellpfadSpalte, .Position = 20, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColZellname, .Position = 21, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColZellnameSpalte, .Position = 22, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True})

    ' seq starts right after 22, the last fixed position, so value columns continue the numbering
    ' without gaps.
    Dim seq As Integer = 23

    ' Trace for wertColCount = 2. Pass i = 1 adds Wert1 at 23 and Wert1Spalte at 24. Pass i = 2
    ' adds Wert2 at 25 and Wert2Spalte at 26, which leaves seq at 27.
    For i As Integer = 1 To wertColCount

      ' Value columns allow 254 characters; their Spalte partners allow 32, matching the fixed
      ' Spalte columns.
      tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = String.Format(ColWertX, i), .Position = seq, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = True})
      seq += 1
      tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = String.Format(ColWertXSpalte, i), .Position = seq, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 32, .AllowNull = True})
      seq += 1

    Next

    ' The primary key comes from IndexInfo.NewPrimaryKeyIndex using the caller's table name and
    ' the StyleID column. The other table classes build their IndexInfo and add the column
    ' themselves.
    tabInfo.PrimaryKey = IndexInfo.NewPrimaryKeyIndex(tableName, colInfo)

    Return tabInfo

  End Function

End Class

End Namespace
