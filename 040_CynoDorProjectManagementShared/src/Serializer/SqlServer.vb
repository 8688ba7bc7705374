' Describes a SQL Server connection that is stored as XML and turned into the two connection types
' the rest of the code uses. The user name and password are held only in the form produced by
' Security.EncryptDbms. The XML sees the Xml-prefixed properties, while code uses the plain ones,
' which convert on every access.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Data.SqlServer
Imports CynoDor.[Shared].Tools

Namespace Serializer
    <System.Xml.Serialization.XmlRootAttribute("SQL-Server")> _
    Public Class SqlServer
#Region "Konstanten"
        <Xml.Serialization.XmlIgnore()>
        Public Const DefaultName As String = "[Default]"
#End Region


#Region "Properties"

        <Xml.Serialization.XmlElement("Server")>
        Public Property Server As String

        <Xml.Serialization.XmlElement("Database")>
        Public Property Database As String

        <Xml.Serialization.XmlElement("IntegratedSecurity")>
        Public Property IntegratedSecurity As Boolean

        <Xml.Serialization.XmlElement("ConnectTimeout")>
        Public Property ConnectTimeout As Integer


        <Xml.Serialization.XmlElement("SqlUserName")>
        Public Property XmlSqlUserName As String

        ''' <summary>
        ''' Marked XmlIgnore so the decoded value is never written; the serializer fills
        ''' XmlSqlUserName and this getter decodes it on each read.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property SqlUserName As String
            Get
                Return Security.DecryptDbms(XmlSqlUserName)
            End Get
            Set(value As String)
                XmlSqlUserName = Security.EncryptDbms(value)
            End Set
        End Property

        <Xml.Serialization.XmlElement("SqlUserPassword")>
        Public Property XmlSqlUserPassword As String


        <Xml.Serialization.XmlIgnore()>
        Public Property SqlUserPassword As String
            Get
                Return Security.DecryptDbms(XmlSqlUserPassword)
            End Get
            Set(value As String)
                XmlSqlUserPassword = Security.EncryptDbms(value)
            End Set
        End Property
#End Region

#Region "Methods"

        Public Function ToEntityConnectionInfo() As EntityConnectionInfo

            ' User name and password are passed whatever IntegratedSecurity says.
            Dim connInfo = New EntityConnectionInfo(Server, Database) With {.IntegratedSecurity = IntegratedSecurity,
                                                                            .UserID = SqlUserName,
                                                                            .Password = SqlUserPassword,
                                                                            .ConnectTimeout = ConnectTimeout}

            Return connInfo

        End Function

        Public Function ToSqlServerSettings() As SqlSettings

            ' With IntegratedSecurity True, both user and password are replaced by empty strings,
            ' e.g. Server S and Database D give SqlSettings(S, D, "", ""). Otherwise the decoded
            ' credentials are passed.
            Return New SqlSettings(Server, Database, If(IntegratedSecurity, "", SqlUserName), If(IntegratedSecurity, "", SqlUserPassword))

        End Function

        Public Overloads Function ToString() As String
            ' This always returns the [Default] constant; the subclass overloads it to return its
            ' Name.
            Return DefaultName
        End Function

#End Region

    End Class

End Namespace
