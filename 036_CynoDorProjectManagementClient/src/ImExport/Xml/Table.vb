' Describes tables for XML import and export: each Table carries connection details, naming,
' display flags and nested metadata containers, and Tables collects them as repeated Table
' elements. Properties marked XmlIgnore are kept only in memory and are neither written nor read
' by the serializer. The three-argument constructor sets identity and file name, while Set fills
' the connection fields from a ManagementData.DatabasePath.
Imports System.Xml
Imports System.Xml.Serialization

Namespace ImExport.Xml

    Public Class Table
        <XmlIgnore()>
        Public ReadOnly Property Image As String
            Get
                ' Order is a string, so it is compared with the text "0"; Nothing or any other
                ' value, such as "2", falls through to the layer icon.
                If Me.Order = CStr(0) Then
                    Return "/CynoDor.Project.Management.ImExport;component/Images/table.png"
                Else
                    Return "/CynoDor.Project.Management.ImExport;component/Images/layer.png"
                End If
            End Get
        End Property

        <XmlIgnore()>
        Public Property ImportFilePathId As Guid

        <XmlIgnore()>
        Public Property Filepath As String
        <XmlIgnore()>
        Public Property Networkpath As String
        <XmlElement("DatabasepathID")>
        Public Property DatabasepathID As Guid
        <XmlElement("DbName")>
        Public Property DbName As String
        <XmlElement("DatabaseName")>
        Public Property DatabaseName As String
        <XmlElement("DSN")>
        Public Property DSN As String
        <XmlElement("UserName")>
        Public Property UserName As String
        <XmlElement("Password")>
        Public Property Password As String
        <XmlElement("ServerName")>
        Public Property ServerName As String
        <XmlElement("Type")>
        Public Property Type As String
        <XmlElement("MetaData")>
        Public Property MetaData As String
        <XmlElement("Name")>
        Public Property Name As String
        <XmlElement("Schema")>
        Public Property Schema As String
        <XmlElement("Order")>
        Public Property Order As String
        <XmlElement("Aliasname")>
        Public Property Aliasname As String
        <XmlElement("FileName")>
        Public Property FileName As String
        <XmlElement("Id")>
        Public Property Id As String
        <XmlElement("Style")>
        Public Property Style As String
        <XmlElement("Thematic")>
        Public Property Thematic As String
        ''' <summary>
        ''' The nested containers start as new instances, so a Table built in code already has
        ''' non-null holders to fill.
        ''' </summary>
        <XmlElement("TableMetadatas")>
        Public Property TableMetadatas As New TableMetadatas
        <XmlElement("ColumnMetadatas")>
        Public Property ColumnMetadatas As New ColumnMetadatas
        <XmlElement("ColumnInfos")>
        Public Property ColumnInfos As New ColumnInfos
        <XmlElement("Hide")>
        Public Property HideFlag As String
        <XmlElement("ReadOnly")>
        Public Property ReadOnlyFlag As String

        ''' <summary>
        ''' XmlSerializer needs the parameterless constructor to create instances while reading.
        ''' </summary>
        Sub New()

        End Sub

        Sub New(id As String, name As String, fileName As String)
            Me.Id = id
            Me.FileName = fileName
            Me.Name = name
        End Sub
        ''' <summary>
        ''' Copies only the database connection fields; Id, Name, FileName, Order and the metadata
        ''' containers are left unchanged.
        ''' </summary>
        Sub [Set](databasePath As ManagementData.DatabasePath)
            Me.DatabasepathID = databasePath.DatabasePathID
            Me.DatabaseName = databasePath.DatabaseName
            Me.ServerName = databasePath.ServerName
            Me.DbName = databasePath.Name
            Me.DSN = databasePath.DSN
            Me.UserName = databasePath.UserName
            Me.Password = databasePath.Password
            Me.Type = databasePath.Type
            Me.MetaData = databasePath.MetaData
        End Sub
    End Class
    Public Class Tables

        ''' <summary>
        ''' Each Table is written as a repeated Table element directly under the root, with no
        ''' wrapper around the list.
        ''' </summary>
        <XmlElement("Table")>
        Public Property Tables As New List(Of Table)

    End Class
End Namespace
