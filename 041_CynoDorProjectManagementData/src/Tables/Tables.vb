' Describes the schema of the user, user-group, recycle-bin, synchronisation and per-user settings
' tables as TableInfo objects. Each class pairs string constants for its table and column names
' with a shared GetTabInfo. GetTabInfo builds a new TableInfo on every call: it adds the columns
' in order, sets a primary key, and for some tables adds RelationShipInfo entries that point to
' parent tables. Those entries name the parent through its TableName constant, or through a
' literal for CynoDorApplication. The parent's column is named with the child's own column
' constant, so the key names in parent and child must match exactly.
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo
Imports System.Xml.Linq
Imports CynoDor.Contracts.Data

Namespace Tables
    ''' <summary>
    ''' The row name is limited to 100 characters, and two XML-typed columns carry column and
    ''' metadata content.
    ''' </summary>
    Public Class RecycleBinTable

        ''' <summary>
        ''' Other code uses these constants when it reads or writes this table, so renaming a
        ''' constant's value changes the schema and every lookup at once.
        ''' </summary>
        Public Const TableName As String = "RecycleBinTable"
        Public Const ColRecycleBinTableID As String = "RecycleBinTableID"
        Public Const ColName As String = "Name"
        Public Const ColColumnInfo As String = "ColumnInfo"
        Public Const ColMetaData As String = "MetaData"


        ''' <summary>
        ''' A fresh TableInfo is built on each call, so a caller that changes the result does not
        ''' affect later callers.
        ''' </summary>
        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            With ti
                .TableName = TableName

                ' The key column is kept in a local variable because the same ColumnInfo object is
                ' added both to ColumnInfos and to the primary key's column list. DefaultValue
                ' holds the text newID() rather than a Guid, so filling in the key is left to
                ' whatever applies this default.
                Dim recycleBinTableIdColumn As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColRecycleBinTableID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(recycleBinTableIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
                ' The type is recorded as the full name System.Xml.Linq.XElement. ColumnInfo is
                ' not nullable here, while MetaData below is nullable.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColColumnInfo, .DataTypeFullName = GetType(XElement).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMetaData, .DataTypeFullName = GetType(XElement).FullName, .AllowNull = True})

                ' For this table the index name comes out as "PK_RecycleBinTable". The same "PK_"
                ' plus table name pattern is used by every class here except User.
                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(recycleBinTableIdColumn)
            End With
            Return ti
        End Function

    End Class

    ''' <summary>
    ''' Records export and import runs. The key is an Integer and every other column is nullable.
    ''' </summary>
    Public Class Synchronisation

        Public Const TableName As String = "Synchronisation"
        Public Const ColSyncID As String = "SyncID"
        Public Const ColExportDate As String = "ExportDate"
        Public Const ColExportTime As String = "ExportTime"
        Public Const ColFolder As String = "Folder"
        Public Const ColDescription As String = "Description"
        Public Const ColGroup As String = "Group"
        Public Const ColUserName As String = "UserName"
        Public Const ColImportDate As String = "ImportDate"


        ''' <summary>
        ''' Unlike the Guid-keyed tables in this namespace, the key column gets no DefaultValue.
        ''' </summary>
        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            With ti
                .TableName = TableName

                Dim syncIdColumn As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSyncID, .DataTypeFullName = GetType(Integer).FullName}
                .ColumnInfos.Add(syncIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColExportDate, .DataTypeFullName = GetType(DateTime).FullName, .AllowNull = True})
                ' The time is stored as text of at most 5 characters, separate from the nullable
                ' DateTime in ExportDate.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColExportTime, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 5, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColFolder, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroup, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColImportDate, .DataTypeFullName = GetType(DateTime).FullName, .AllowNull = True})

                ' The index name comes out as "PK_Synchronisation", and the key is the single
                ' SyncID column.
                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(syncIdColumn)
            End With

            Return ti
        End Function

    End Class

    ''' <summary>
    ''' Holds named entries with an integer Id and a Boolean Default flag, keyed by a separate Guid.
    ''' </summary>
    Public Class UserAddressDataConfig
        Public Const TableName = "UserAddressDataConfig"
        Public Const ColUserAddressDataConfigId As String = "UserAddressDataConfigID"
        Public Const ColId As String = "Id"
        Public Const ColName As String = "Name"
        Public Const ColDefault As String = "Default"


        ''' <summary>
        ''' The key variable is declared outside the With block but assigned inside it. It then
        ''' serves both the column list and the primary key.
        ''' </summary>
        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim userAddressDataConfigIdColumn As Global.CynoDor.Data.DataTools.ColumnInfo
            With ti
                .TableName = TableName

                userAddressDataConfigIdColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserAddressDataConfigId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(userAddressDataConfigIdColumn)
                ' Id is a plain Integer column with no relationship or index attached. Only the
                ' Guid column forms the primary key.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColId, .DataTypeFullName = GetType(Integer).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
                ' The Boolean column has no AllowNull set, unlike the optional columns elsewhere
                ' that set it to True.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDefault, .DataTypeFullName = GetType(Boolean).FullName})

                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(userAddressDataConfigIdColumn)
            End With
            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Maps a name of up to 100 characters to an integer ItemID, keyed by a Guid.
    ''' </summary>
    Public Class UserInterface
        Public Const TableName = "UserInterface"
        Public Const ColUserInterfaceId As String = "UserInterfaceID"
        Public Const ColName As String = "Name"
        Public Const ColItemID As String = "ItemID"


        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim userInterfaceIdColumn As Global.CynoDor.Data.DataTools.ColumnInfo
            With ti
                .TableName = TableName

                userInterfaceIdColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserInterfaceId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(userInterfaceIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColItemID, .DataTypeFullName = GetType(Integer).FullName})

                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(userInterfaceIdColumn)
            End With
            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Stores per-user key/value entries with an optional category and description. Each row
    ''' belongs to a User row through UserID.
    ''' </summary>
    Public Class UserMetaData
        Public Const TableName = "UserMetaData"
        Public Const ColUserMetaDataID As String = "UserMetaDataID"
        Public Const ColUserID As String = "UserID"
        Public Const ColKey As String = "Key"
        Public Const ColValue As String = "Value"
        Public Const ColCategory As String = "Category"
        Public Const ColDescription As String = "Description"

        ''' <summary>
        ''' The columns are added in a different order from the constants: Category comes before
        ''' Key. The table's column order follows the Add calls, not the declarations.
        ''' </summary>
        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim userMetaDataIdColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                userMetaDataIdColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserMetaDataID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(userMetaDataIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCategory, .DataTypeFullName = GetType(String).FullName, .AllowNull = True, .ColumnSize = 150})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
                ' Value has no ColumnSize, whereas UserAppData.Value sets an explicit size of
                ' Integer.MaxValue.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 500, .AllowNull = True})

                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(userMetaDataIdColumn)

                ' A single relationship makes User the parent. Inside this namespace,
                ' User.TableName resolves to the Tables.User constant "User".
                Dim ri As RelationShipInfo

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = User.TableName
                ' ColUserID ("UserID") is used as the parent column name as well. This matches
                ' User.ColUserId, which has the same value "UserID".
                ri.PrimaryKeyColumns.Add(ColUserID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColUserID)
                ri.RelationShipType = RelationShipType.ParentChild
                .RelationShipInfos.Add(ri)
            End With
            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Link table between User and UserGroup. Each row pairs one UserID with one UserGroupID under
    ''' its own Guid key.
    ''' </summary>
    Public Class UserUserGroup
        Public Const TableName = "UserUserGroup"
        Public Const ColUserUserGroupId As String = "UserUserGroupID"
        Public Const ColUserID As String = "UserID"
        Public Const ColUserGroupID As String = "UserGroupID"

        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim userUserGroupIdColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                userUserGroupIdColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserUserGroupId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(userUserGroupIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserGroupID, .DataTypeFullName = GetType(Guid).FullName})

                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(userUserGroupIdColumn)

                ' Two relationships are added. The first, to User, is ParentChild; the second, to
                ' UserGroup, is OneToMany.
                Dim ri As RelationShipInfo

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = User.TableName
                ri.PrimaryKeyColumns.Add(ColUserID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColUserID)
                ri.RelationShipType = RelationShipType.ParentChild
                .RelationShipInfos.Add(ri)

                ' A new RelationShipInfo is created here instead of reusing the first one. Editing
                ' the first one would alter the entry already added to RelationShipInfos.
                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = UserGroup.TableName
                ' "UserGroupID" matches UserGroup.ColUserGroupId, so the parent and child columns
                ' line up by name.
                ri.PrimaryKeyColumns.Add(ColUserGroupID)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColUserGroupID)
                ri.RelationShipType = RelationShipType.OneToMany
                .RelationShipInfos.Add(ri)
            End With

            Return ti
        End Function
    End Class

    ''' <summary>
    ''' Named groups referenced by UserUserGroup. The name is limited to 50 characters and the
    ''' description is optional.
    ''' </summary>
    Public Class UserGroup
        Public Const TableName = "UserGroup"
        Public Const ColUserGroupId As String = "UserGroupID"
        Public Const ColName As String = "Name"
        Public Const ColDescription As String = "Description"

        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim userGroupIdColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName


                ' The Guid key follows the same pattern as the other tables. Its column name
                ' "UserGroupID" is what UserUserGroup relies on for its relationship.
                userGroupIdColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserGroupId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(userGroupIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})

                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(userGroupIdColumn)
            End With

            Return ti
        End Function
    End Class


    ''' <summary>
    ''' Users with a name, a password text column, four Boolean flags and an optional description,
    ''' plus twenty numbered address columns.
    ''' </summary>
    Public Class User
        Public Const TableName = "User"

        Public Const ColUserId As String = "UserID"
        Public Const ColName As String = "Name"
        Public Const ColPassword As String = "Password"
        Public Const ColAdmin As String = "Admin"
        Public Const ColProject As String = "Project"
        Public Const ColCity As String = "City"
        Public Const ColInternetCity As String = "InternetCity"
        Public Const ColDescription As String = "Description"
        ''' <summary>
        ''' This constant is private, so code outside the class cannot reference it. Callers must
        ''' build names such as "AddressColumn3" themselves.
        ''' </summary>
        Private Const ColAddressColumn As String = "AddressColumn"

        ''' <summary>
        ''' Differs from the other classes in two ways: it builds the primary key through
        ''' IndexInfo.NewPrimaryKeyIndex and calls AddTimestampInfo. No other class here does
        ''' either.
        ''' </summary>
        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo

            Dim userIdColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                userIdColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(userIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColPassword, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColAdmin, .DataTypeFullName = GetType(Boolean).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColProject, .DataTypeFullName = GetType(Boolean).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCity, .DataTypeFullName = GetType(Boolean).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInternetCity, .DataTypeFullName = GetType(Boolean).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})

                ' Adds AddressColumn1 through AddressColumn20, each an optional string of up to 70
                ' characters. With the eight fixed columns that makes 28 columns before
                ' AddTimestampInfo runs.
                For i As Integer = 1 To 20
                    .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = String.Format("{0}{1}", ColAddressColumn, i), .DataTypeFullName = GetType(String).FullName, .ColumnSize = 70, .AllowNull = True})
                Next i

                ' The key column comes from the userIdColumn variable, the same object already in
                ' ColumnInfos.
                .PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, userIdColumn)

                ' This call comes after the columns and the key have been set.
                .AddTimestampInfo()
            End With
            Return ti
        End Function

    End Class

    ''' <summary>
    ''' Per-user, per-application key/value settings. Each row points to both a User row and a
    ''' CynoDorApplication row.
    ''' </summary>
    Public Class UserAppData
        Public Const TableName = "UserAppData"
        Public Const ColUserAppDataId As String = "UserAppDataID"
        Public Const ColUserId As String = "UserID"
        Public Const ColCynoDorApplicationId As String = "CynoDorApplicationID"
        Public Const ColKey As String = "Key"
        Public Const ColValue As String = "Value"

        Public Shared Shadows Function GetTabInfo() As TableInfo
            Dim ti As New TableInfo
            Dim userAppDataIdColumn As Global.CynoDor.Data.DataTools.ColumnInfo

            With ti
                .TableName = TableName

                userAppDataIdColumn = New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserAppDataId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
                .ColumnInfos.Add(userAppDataIdColumn)
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserId, .DataTypeFullName = GetType(Guid).FullName})
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCynoDorApplicationId, .DataTypeFullName = GetType(Guid).FullName})
                ' Key is limited to 30 characters, much shorter than the 100 allowed for
                ' UserMetaData.Key.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 30})
                ' The size is the largest Integer, 2147483647, rather than being left unset.
                .ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName, .ColumnSize = Integer.MaxValue})

                .PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
                .PrimaryKey.ColumnInfos.Add(userAppDataIdColumn)

                ' Both relationships use ParentChild, so each parent table has an entry whose
                ' foreign key is a column of this table.
                Dim ri As RelationShipInfo

                ri = New RelationShipInfo
                ri.PrimaryKeyTableName = User.TableName
                ri.PrimaryKeyColumns.Add(ColUserId)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColUserId)
                ri.RelationShipType = RelationShipType.ParentChild
                .RelationShipInfos.Add(ri)

                ri = New RelationShipInfo
                ' The parent table is named with a literal rather than a TableName constant. A
                ' rename of that table is not caught at compile time.
                ri.PrimaryKeyTableName = "CynoDorApplication"
                ' The child's constant is used as the parent column name too, so the parent
                ' table's key column must be called "CynoDorApplicationID" exactly.
                ri.PrimaryKeyColumns.Add(ColCynoDorApplicationId)
                ri.ForeignKeyTableName = TableName
                ri.ForeignKeyColumns.Add(ColCynoDorApplicationId)
                ri.RelationShipType = RelationShipType.ParentChild
                .RelationShipInfos.Add(ri)
            End With

            Return ti
        End Function
    End Class

End Namespace
