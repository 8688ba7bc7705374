Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis

''' <summary>
''' Where the sewer data lives: the database of the manhole table (Schacht) and what it says of itself (system, server,
''' database, version), for the Kanal info of the card program (028 KanalDbInfo).
''' </summary>
Public Class DatabaseInfos
    Inherits KanalBase

    Public Sub New(gisMain As IGisMain)
        MyBase.New(gisMain.GisData)
    End Sub

    ''' <summary>
    ''' The database of table Schacht; Nothing when the table is not open from a database.
    ''' </summary>
    Public ReadOnly Property SchachtDatabase As IDatabase
        Get
            Try
                Return Database("Schacht")
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The data source's GIS type (PostGis, SQLServer, Oracle); the table type has several names for one value.
    ''' </summary>
    Public Function GetDatabaseTyp() As String
        Return MixDataGis.TableManager.GetBaseTableGis("Schacht", True).GisType.ToString()
    End Function

    Public Function GetServer() As String
        Return SchachtDatabase.DbSet.Server
    End Function

    Public Function GetDatabase() As String
        Return SchachtDatabase.DbSet.Database
    End Function

    ''' <summary>
    ''' The server's version text (SELECT version() on PostgreSQL, @@VERSION on SQL Server).
    ''' </summary>
    Public Function GetDBVersion() As String
        Dim query = If(MixDataGis.Table("Schacht").TableType = IGis.TableType.PostGis, "SELECT version()", "SELECT @@VERSION")
        Return Convert.ToString(SchachtDatabase.ExecuteScalar(query))
    End Function

End Class
