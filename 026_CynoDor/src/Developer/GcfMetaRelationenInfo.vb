Imports CynoDor.Data
Imports CynoDor.Shared

Namespace Developer
    ''' <summary>
    ''' Wraps one MetaRelationen row, a table name with a key and value pair, and defines enums for
    ''' key names and sync types. Reads and writes go through GetTrimmedRecValueS and UpdateColumn
    ''' on the wrapped row.
    ''' </summary>
    Public Class GcfMetaRelationenInfo
        Inherits GcfInfo

        Public Sub New(ByRef cfgRow As DataRow)
            MyBase.New(cfgRow)
        End Sub

        ''' <summary>
        ''' PrimaryKey is 0 and MinZoom is 1, and SyncType skips to 3, so no member has the value 2.
        ''' </summary>
        Public Enum Keys
            PrimaryKey
            MinZoom
            SyncType = 3
            Synchronisation = 4
            Temporary = 5
            Hide = 6
        End Enum

        ''' <summary>
        ''' Stored as Byte, with Lookup 0, NoSync 1 and ImportOnly 2.
        ''' </summary>
        Public Enum ValueSyncType As Byte
            Lookup
            NoSync
            ImportOnly
        End Enum

        Public Property Table() As String
            Get
                Return _row.GetTrimmedRecValueS("Table")
            End Get
            Set(ByVal Value As String)
                _row.UpdateColumn("Table", Value)
            End Set
        End Property

        ''' <summary>
        ''' Friend, so code outside this assembly can read and set only Table and Value.
        ''' </summary>
        Friend Property Key() As String
            Get
                Return _row.GetTrimmedRecValueS("Key")
            End Get
            Set(ByVal Value As String)
                _row.UpdateColumn("Key", Value)
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _row.GetTrimmedRecValueS("Value")
            End Get
            Set(ByVal Value As String)
                _row.UpdateColumn("Value", Value)
            End Set
        End Property
    End Class
End Namespace
