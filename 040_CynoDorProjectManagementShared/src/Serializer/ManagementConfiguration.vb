' Gives inherited SQL Server connection settings a display name so several can be told apart, plus
' an in-memory id that is never written to the XML. FromSqlServer builds one by copying every
' setting of a plain SqlServer.
Namespace Serializer
    <System.Xml.Serialization.XmlRootAttribute("ManagementConfiguration")>
    Public Class ManagementConfiguration
        Inherits SqlServer
#Region "Properties"

        <Xml.Serialization.XmlAttribute("Name")>
        Public Property Name As String

        <Xml.Serialization.XmlIgnore()>
        Public Property ConfigId As Guid
            Get
                ' An unset id becomes a new Guid on first read and is then kept, so each
                ' deserialized instance gets a fresh id per load.
                If _configId.Equals(Guid.Empty) Then _configId = Guid.NewGuid
                Return _configId
            End Get
            Set(value As Guid)
                _configId = value
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()>
        Private _configId As Guid

#End Region

#Region "Methods"

        Public Shared Function FromSqlServer(ByVal sql As SqlServer, ByVal name As String) As ManagementConfiguration

            If sql.IsNull Then Return Nothing
            ' The credentials are read through the decoding getters and encoded again by the
            ' setters.
            Return New ManagementConfiguration With {.Name = name,
                                                     .Server = sql.Server,
                                                     .Database = sql.Database,
                                                     .IntegratedSecurity = sql.IntegratedSecurity,
                                                     .ConnectTimeout = sql.ConnectTimeout,
                                                     .SqlUserName = sql.SqlUserName,
                                                     .SqlUserPassword = sql.SqlUserPassword}

        End Function

        ''' <summary>
        ''' This is declared Overloads, not Overrides, so Name is returned only when the call goes
        ''' through a ManagementConfiguration reference.
        ''' </summary>
        Public Overloads Function ToString() As String
            Return Name

        End Function

#End Region

    End Class
End Namespace
