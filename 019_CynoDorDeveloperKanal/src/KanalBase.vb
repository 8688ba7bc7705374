' Wraps an IGisData source and exposes it both as Mix data and as MapInfo data, converting the
' source on every property access. Derived classes use Database to reach the database behind a
' base table, which defaults to "Schacht". PrepareTempTable copies a server-side table into a
' local native temp table. It opens the server table, commits it to one temp file, reopens that
' file under the destination name, commits again to a second file, reopens from that, and finally
' closes the server table.
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis

Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports CynoDor.Gis.Mix
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Win.Dialogs
Imports CynoDor.Project.Management.[Shared]
Imports Res = CynoDor.Resources.Resources

Public Class KanalBase
    Private ReadOnly Property SourceGis As IGisData
    Public Sub New(ByRef dataGis As IGisData)
        SourceGis = dataGis
    End Sub

    Public ReadOnly Property MixDataGis As CynoDor.Gis.Mix.Data
        Get
            ' Each read calls ToMixDataGis again, so callers repeat the conversion on every
            ' access.
            Return SourceGis.ToMixDataGis()
        End Get
    End Property

    Public ReadOnly Property MiDataGis As CynoDor.Gis.MapInfo.Data
        Get
            Return SourceGis.ToMiDataGis()
        End Get
    End Property

    Protected ReadOnly Property Database(Optional ByVal baseTableName As String = "Schacht") As IDatabase
        Get
            Return MixDataGis.GetIDatabase(baseTableName)
        End Get
    End Property

    Public Sub PrepareTempTable(ByVal serverTable As String, ByVal sourceTable As String, ByVal destTable As String)
        ' The CType cast throws InvalidCastException if the Mix view is not a BaseDataGis. The
        ' base table supplies the table type and GIS id for the server table.
        Dim baselayer As IGisData.ITable = CType(MixDataGis, BaseDataGis).TableManager.GetBaseTable(sourceTable, True)
        ' clone needed name for server objects
        Dim tableParams As New IGisData.ITable.TableParams() With {
            .TableType = baselayer.TableType,
            .DbmsOpenType = IGisData.ITable.DbmsOpenType.ServerTab,
            .Name = serverTable,
            .DbmsTable = serverTable,
            .DbmsBaseTable = sourceTable,
            .DbmsId = baselayer.GisId,
            .CloseIfOpen = True
            }

        ' CloseIfOpen replaces any table already open under serverTable, so repeated calls start
        ' from a fresh server table.
        MixDataGis.Table(serverTable).OpenTable(tableParams)

        ' copy data to temporary native tables => transfer from postgres to native tab at the server
        ' VerfolgungZuAblauf
        Dim destFile As String = IO.Path.Combine(ApplicationInfo.GetInfo.TempPath, destTable + "N.TAB")
        ' The temp file name is destTable plus "N.TAB", so destTable "VerfolgungKnoten" becomes
        ' VerfolgungKnotenN.TAB in the temp path.
        MiDataGis.Table(serverTable).Commit(destFile, "Native")
        MiDataGis.Table(serverTable).Close()
        ' Closes any earlier table under destTable so that the reopen below binds the name to the
        ' new file.
        MiDataGis.Table(destTable).Close()
        MixDataGis.Table(destTable).OpenTable(destFile, False, True) ' as TEMP first

        destFile = IO.Path.Combine(ApplicationInfo.GetInfo.TempPath, destTable + "NN.TAB")
        ' The second commit writes "NN.TAB", so the final table is backed by a different file than
        ' the one it was opened from.
        MiDataGis.Table(destTable).Commit(destFile, "Native")
        MixDataGis.Table(destTable).Close()
        MixDataGis.Table(destTable).OpenTable(destFile, False, True) ' as TEMP final
        ' VerfolgungZuAblauf - FileName
        MixDataGis.Table(serverTable).Close()
    End Sub


End Class
