' Describes and accesses a table that stores version numbers keyed by Type. GetTableInfo gives the
' schema: a Double Version column and a nullable 50-character Type column that carries the primary
' key. GetVersion and SetVersion both load the whole table, narrow its DefaultView with a Type
' filter when that column exists, and clear the filter afterwards; SetVersion then writes the
' table back through UpdateDataTable. Tables without a Type column are still read and written as a
' single unfiltered version.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.ADO

Namespace Tables
    Public Class GSysVersion

        Public Const TBL_NAME = "GSysVersion"

        Public Const COL_VERSION = "Version"
        Public Const COL_TYPE = "Type"


        Public Shared Function GetTableInfo() As DataTools.TableInfo
            Dim ti As New DataTools.TableInfo
            ti.TableName = TBL_NAME

            Dim ci As New DataTools.ColumnInfo()
            ci.ColumnName = COL_VERSION
            ci.DataTypeFullName = GetType(Double).FullName

            ti.ColumnInfos.Add(ci)

            ci = New DataTools.ColumnInfo
            ci.ColumnName = COL_TYPE
            ci.DataTypeFullName = GetType(String).FullName
            ci.ColumnSize = 50
            ci.AllowNull = True
            ti.ColumnInfos.Add(ci)

            ' ci still refers to the Type column here, so the primary key covers Type alone.
            Dim index = New DataTools.IndexInfo With {.TableName = TBL_NAME, .IndexName = "PK_GSysVersion", .PrimaryKey = True}
            index.ColumnInfos.Add(ci)

            ti.PrimaryKey = index

            Return ti
        End Function

        ''' <summary>
        ''' Returns 0 when the table does not exist, and otherwise the Version of the first row of
        ''' the filtered view; an empty type sets no filter, so the first row of the whole table is
        ''' used.
        ''' </summary>
        Public Shared Function GetVersion(ByVal db As IDatabase, ByVal type As String) As Double
            Dim v As Double = 0
            If db.TableExists(TBL_NAME, "") Then
                Dim dt = db.GetDataTable(TBL_NAME)
                If Not dt.Columns(COL_TYPE) Is Nothing Then
                    dt.DefaultView.RowFilter = GetRowFilter(type)
                End If

                v = GetVersion(dt.DefaultView)
                ' Cleared because the filter stays on the table's DefaultView and would otherwise
                ' keep hiding rows.
                dt.DefaultView.RowFilter = ""

            End If

            Return v
        End Function


        Private Shared Function GetVersion(ByVal dvGSysVersion As DataView) As Double
            If dvGSysVersion Is Nothing Then
                Return 0
            ElseIf dvGSysVersion.Count = 0 Then
                Return 0
            Else
                ' A null Version reads as 0, the same as a missing row.
                If dvGSysVersion(0).Row.IsNull(COL_VERSION) Then
                    Return 0
                Else
                    Return CDbl(dvGSysVersion(0).Item(COL_VERSION))
                End If
            End If
        End Function


        Public Shared Sub SetVersion(ByVal value As Double, ByVal type As String, ByVal db As IDatabase)
            Dim dtGSysVersion = db.GetDataTable(TBL_NAME)
            If Not dtGSysVersion.Columns(COL_TYPE) Is Nothing Then
                dtGSysVersion.DefaultView.RowFilter = GetRowFilter(type)
            End If
            ' With no row for this type, a row without a type (written before the Type column) is
            ' taken over and gets this type and value; else a new row is added, so the rows of
            ' other types keep their versions.
            If dtGSysVersion.DefaultView.Count = 0 Then
                dtGSysVersion.DefaultView.RowFilter = If(dtGSysVersion.Columns(COL_TYPE) Is Nothing, "", $"{COL_TYPE} IS NULL")
                If dtGSysVersion.DefaultView.Count = 0 Then
                    Dim drGSysVersion = dtGSysVersion.NewRow()
                    drGSysVersion(COL_VERSION) = value
                    If dtGSysVersion.Columns(COL_TYPE) IsNot Nothing Then drGSysVersion(COL_TYPE) = type
                    dtGSysVersion.Rows.Add(drGSysVersion)
                Else
                    ' Reached only when the Type column exists, because without it the unfiltered
                    ' view is empty only for an empty table.
                    Dim drv = dtGSysVersion.DefaultView(0)
                    drv(COL_VERSION) = value
                    drv(COL_TYPE) = type
                End If
            Else
                ' With an empty type no filter is applied, so this overwrites the first row of the
                ' whole table.
                dtGSysVersion.DefaultView(0)(COL_VERSION) = value
            End If

            dtGSysVersion.DefaultView.RowFilter = ""
            db.UpdateDataTable(dtGSysVersion)
        End Sub

        ''' <summary>
        ''' Gives a filter of the form Type = followed by the value from Tools.HQ; a null or empty
        ''' type gives an empty filter, which shows all rows.
        ''' </summary>
        Private Shared Function GetRowFilter(ByVal type As String) As String
            If String.IsNullOrEmpty(type) = False Then
                Return String.Format("{0} = {1}", COL_TYPE, Tools.HQ(type))
            Else
                Return ""
            End If
        End Function

    End Class

End Namespace
