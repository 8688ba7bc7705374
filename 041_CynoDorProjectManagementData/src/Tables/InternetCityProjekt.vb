Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables
    ''' <summary>
    ''' Table layout for InternetCity projects: a name, an export folder and the print settings.
    ''' </summary>
    Public Class InternetCityProjekt
        Public Const TableName As String = "InternetCityProjekt"
        Public Const ColInternetCityProjektID As String = "InternetCityProjektID"
        Public Const ColName As String = "Name"
        Public Const ColExportFolder As String = "ExportFolder"
        Public Const ColPrint As String = "Print"
        Public Const ColPrintHeader As String = "PrintHeader"
        Public Const ColPrintFooter As String = "PrintFooter"
        Public Const ColPrintLogo As String = "PrintLogo"
        Public Const ColLogoLeft As String = "LogoLeft"
        Public Const ColLogoCenter As String = "LogoCenter"
        Public Const ColLogoRight As String = "LogoRight"

        Public Shared Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim idColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                idColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(idColumn)
                ' Only Print is required; the texts set no ColumnSize.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColExportFolder, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColPrint, .DataTypeFullName = GetType(Boolean).FullName})
                For Each column In {ColPrintHeader, ColPrintFooter, ColPrintLogo, ColLogoLeft, ColLogoCenter, ColLogoRight}
                    .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = column, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
                Next

                .PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, idColumn)
            End With
            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Table layout for key/value entries of an InternetCity project.
    ''' </summary>
    Public Class InternetCityProjektMetaData
        Public Const TableName As String = "InternetCityProjektMetaData"
        Public Const ColInternetCityProjektMetaDataID As String = "InternetCityProjektMetaDataID"
        Public Const ColKey As String = "Key"
        Public Const ColValue As String = "Value"
        Public Const ColInternetCityProjektID As String = "InternetCityProjektID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim idColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                idColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektMetaDataID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(idColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})

                .PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, idColumn)

                Dim ri As New RelationShipInfo
                ri.PrimaryKeyTableName = InternetCityProjekt.TableName
                ri.PrimaryKeyColumns.Add(ColInternetCityProjektID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColInternetCityProjektID)
                ri.RelationShipType = RelationShipType.ManyToOne
                .RelationShipInfos.Add(ri)
            End With
            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Table layout for key/value entries of a group within an InternetCity project.
    ''' </summary>
    Public Class InternetCityProjektGroupMetaData
        Public Const TableName As String = "InternetCityProjektGroupMetaData"
        Public Const ColInternetCityProjektGroupMetaDataID As String = "InternetCityProjektGroupMetaDataID"
        Public Const ColKey As String = "Key"
        Public Const ColValue As String = "Value"
        Public Const ColGroupID As String = "GroupID"
        Public Const ColInternetCityProjektID As String = "InternetCityProjektID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim idColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                idColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektGroupMetaDataID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(idColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})

                .PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, idColumn)

                Dim ri As RelationShipInfo

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = Group.TableName
                ri.PrimaryKeyColumns.Add(ColGroupID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColGroupID)
                ri.RelationShipType = RelationShipType.ManyToOne
                .RelationShipInfos.Add(ri)

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = InternetCityProjekt.TableName
                ri.PrimaryKeyColumns.Add(ColInternetCityProjektID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColInternetCityProjektID)
                ri.RelationShipType = RelationShipType.ManyToOne
                .RelationShipInfos.Add(ri)
            End With
            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Table layout for the users of an InternetCity project, each with a status.
    ''' </summary>
    Public Class InternetCityProjektUser
        Public Const TableName As String = "InternetCityProjektUser"
        Public Const ColInternetCityProjektUserID As String = "InternetCityProjektUserID"
        Public Const ColUserStatus As String = "UserStatus"
        Public Const ColInternetCityProjektID As String = "InternetCityProjektID"
        Public Const ColUserID As String = "UserID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim idColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                idColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektUserID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(idColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserStatus, .DataTypeFullName = GetType(Integer).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})

                .PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, idColumn)

                Dim ri As RelationShipInfo

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = InternetCityProjekt.TableName
                ri.PrimaryKeyColumns.Add(ColInternetCityProjektID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColInternetCityProjektID)
                ri.RelationShipType = RelationShipType.ManyToOne
                .RelationShipInfos.Add(ri)

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = User.TableName
                ri.PrimaryKeyColumns.Add(ColUserID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColUserID)
                ri.RelationShipType = RelationShipType.ManyToOne
                .RelationShipInfos.Add(ri)
            End With
            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Table layout for the user groups of an InternetCity project. The status column is named
    ''' UserStats, as the model's entity has it.
    ''' </summary>
    Public Class InternetCityProjektUserGroup
        Public Const TableName As String = "InternetCityProjektUserGroup"
        Public Const ColInternetCityProjektUserGroupID As String = "InternetCityProjektUserGroupID"
        Public Const ColUserStats As String = "UserStats"
        Public Const ColInternetCityProjektID As String = "InternetCityProjektID"
        Public Const ColUserGroupID As String = "UserGroupID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim idColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                idColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektUserGroupID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(idColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserStats, .DataTypeFullName = GetType(Integer).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCityProjektID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserGroupID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})

                .PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, idColumn)

                Dim ri As RelationShipInfo

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = InternetCityProjekt.TableName
                ri.PrimaryKeyColumns.Add(ColInternetCityProjektID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColInternetCityProjektID)
                ri.RelationShipType = RelationShipType.ManyToOne
                .RelationShipInfos.Add(ri)

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = UserGroup.TableName
                ri.PrimaryKeyColumns.Add(ColUserGroupID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColUserGroupID)
                ri.RelationShipType = RelationShipType.ManyToOne
                .RelationShipInfos.Add(ri)
            End With
            Return ti
        End Function
    End Class
End Namespace
