' Defines the object model that XmlSerializer maps to and from the import/export XML. Groups holds
' a flat list of Group elements. Each Group nests its tables, macros, user groups, users, module
' configurations, metadata and folder, and each macro nests its own user and user-group lists.
' Read-only and XmlIgnore properties are worked out at runtime and never written. On Group, Name,
' Configuration and Application are XML attributes and the rest are child elements.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports CynoDor.Extensions

Namespace ImExport.Xml
    Public Class Groups
        ''' <summary>
        ''' XmlElement on a list, with no XmlArray, writes each Group directly under the root with
        ''' no wrapper, e.g. &lt;Groups&gt;&lt;Group/&gt;&lt;Group/&gt;&lt;/Groups&gt;.
        ''' </summary>
        <XmlElement("Group")>
        Public Property GroupList As New List(Of Group)
    End Class


#Region "Group"
    Public Class Group
        ''' <summary>
        ''' GroupId is a child element, while the next three properties are attributes, so a group
        ''' reads as &lt;Group Name=".." Configuration=".."
        ''' Application=".."&gt;&lt;GroupId&gt;…&lt;/GroupId&gt;…&lt;/Group&gt;.
        ''' </summary>
        <XmlElement("GroupId")>
        Public Property GroupId As Guid
        <XmlAttribute("Name")>
        Public Property Name As String
        <XmlAttribute("Configuration")>
        Public Property Configuration As String
        <XmlAttribute("Application")>
        Public Property Application As String
        <XmlElement("Tables")>
        Public Property Tables As New Tables

        <XmlElement("Order")>
        Public Property Order As String

        <XmlElement("Macros")>
        Public Property Macros As New Macros

        <XmlElement("UserGroups")>
        Public Property UserGroups As New UserGroups

        <XmlElement("Users")>
        Public Property Users As New AllRequiredUsers

        <XmlElement("ModulConfigurations")>
        Public Property ModulConfigurations As New ModulConfigurations

        <XmlElement("GroupMetadatas")>
        Public Property GroupMetadatas As New GroupMetadatas

        <XmlElement("Folder")>
        Public Property Folder As New Folder

        ''' <summary>
        ''' These GUID-typed elements stay Guid.Empty when they are absent from the XML.
        ''' </summary>
        <XmlElement("ImportFilepath")>
        Public Property ImportFilePath As Guid

        <XmlElement("ImportMacroFilepath")>
        Public Property ImportMacroFilePath As Guid

        <XmlElement("ImportFilepathname")>
        Public Property ImportFilepathname As String

        <XmlElement("ImportMacroFilepathname")>
        Public Property ImportMacroFilepathname As String

        <XmlElement("ImportNetworkpath")>
        Public Property ImportNetworkpath As String

        <XmlElement("ImportMacroNetworkpath")>
        Public Property ImportMacroNetworkpath As String

        ''' <summary>
        ''' Returns the first table, in list order, whose DatabasepathID is not Guid.Empty, and
        ''' caches it in the backing field. If no table matches, the field stays Nothing and the
        ''' search runs again on every read. Once a table is found, later changes to Tables do not
        ''' change the result.
        ''' </summary>
        Public ReadOnly Property FirstDatabaseTable As Table
            Get
                If _FirstDatabaseTable.IsNull Then
                    _FirstDatabaseTable = Me.Tables.Tables.Where(Function(t) Not t.DatabasepathID = Guid.Empty).Select(Function(t) t).FirstOrDefault
                End If
                Return _FirstDatabaseTable
            End Get
        End Property
        Private _FirstDatabaseTable As Table
    End Class

    Public Class GroupMetadatas
        ''' <summary>
        ''' Unlike the other wrappers, this list has no New, so it stays Nothing when the XML holds
        ''' no items. Each item is written as its own GroupMetadatas element inside the outer
        ''' GroupMetadatas element.
        ''' </summary>
        <XmlElement("GroupMetadatas")>
        Public Property GroupMetadatas As List(Of GroupMetadata)

    End Class

    Public Class GroupMetadata
        <XmlElement("GroupMetaDataID")>
        Public Property GroupMetaDataID As Guid

        <XmlElement("Key")>
        Public Property Key As String

        <XmlElement("Value")>
        Public Property Value As String

        <XmlElement("Category")>
        Public Property Category As String

    End Class

#End Region

#Region "Macro"
    Public Class Macros
        <XmlElement("Macro")>
        Public Property Macros As New List(Of Macro)
    End Class

    Public Class Macro
        <XmlElement("GroupMacroId")>
        Public Property GroupMacroId As Guid

        <XmlElement("Id")>
        Public Property Id() As String
        <XmlElement("Name")>
        Public Property Name() As String
        <XmlElement("Text")>
        Public Property Text() As String
        ''' <summary>
        ''' Returns Text only when Filepath passes IsNotNull, and the empty string otherwise, so the
        ''' result depends on Filepath being set, not on Text.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property Relativepath As String
            Get
                If Filepath.IsNotNull() Then
                    Return Text
                End If
                Return String.Empty
            End Get
        End Property
        <XmlElement("Filepath")>
        Public Property Filepath() As String
        ''' <summary>
        ''' An empty Filepath gives Guid.Empty. Any other value must be in a GUID format, or the
        ''' Guid constructor throws a FormatException.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property FilePathId As Guid
            Get
                If Filepath.IsEmpty() Then
                    Return Guid.Empty
                End If
                Return New Guid(Filepath)
            End Get
        End Property
        <XmlElement("Sort")>
        Public Property Sort() As String
        <XmlElement("Menu")>
        Public Property Menu() As String
        <XmlElement("Buttonpad")>
        Public Property Buttonpad() As String
        <XmlElement("Icon")>
        Public Property Icon() As String

        <XmlElement("Type")>
        Public Property Type() As String
        ''' <summary>
        ''' Maps the Type codes "1" to "8" to fixed labels, e.g. "3" gives "Ansicht". Any other
        ''' value, including Nothing or an empty string, falls to Case Else and returns "Funktion".
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property TypeName As String
            Get
                Select Case Type
                    Case "1"
                        Return "Makro"
                    Case "2"
                        Return "Thema"
                    Case "3"
                        Return "Ansicht"
                    Case "4"
                        Return "MulitSQL"
                    Case "5"
                        Return "Darstellung"
                    Case "6"
                        Return "MultiEditor"
                    Case "7"
                        Return "Suche"
                    Case "8"
                        Return "Fenster-Set"
                    Case Else
                        Return "Funktion"
                End Select
            End Get
        End Property

        <XmlElement("TableRelationId")>
        Public Property TableRelationId() As String

        ''' <summary>
        ''' Users and UserGroups have no New, so they are Nothing when the macro XML lacks these
        ''' elements, and callers must check them before reading their lists.
        ''' </summary>
        <XmlElement("Users")>
        Public Property Users() As MacroUsers
        <XmlElement("UserGroups")>
        Public Property UserGroups() As MacroUserGroups

        <XmlElement("SourceTablename")>
        Public Property SourceTablename() As String
        <XmlElement("DestinationTablename")>
        Public Property DestinationTablename() As String

        ''' <summary>
        ''' Being XmlIgnore, this value is never read from or written to XML; it holds only what
        ''' code sets at runtime and is Guid.Empty by default.
        ''' </summary>
        <XmlIgnore>
        Public Property ImportFilePathID As Guid

    End Class
#End Region

#Region "MacroUserGroup"
    Public Class MacroUserGroups
        ''' <summary>
        ''' Items repeat as UserGroups elements inside the macro's UserGroups element, the same
        ''' nesting pattern used by GroupMetadatas.
        ''' </summary>
        <XmlElement("UserGroups")>
        Public Property UserGroups As New List(Of MacroUserGroup)
    End Class

    Public Class MacroUserGroup
        <XmlElement("MacrousergroupId")>
        Public Property MacrousergroupId As Guid
        <XmlElement("Name")>
        Public Property Name() As String

        <XmlElement("Users")>
        Public Property Users() As MacroUserGroupUsers
    End Class

    Public Class MacroUserGroupUsers
        <XmlElement("Users")>
        Public Property Users As New List(Of MacroUserGroupUser)
    End Class

    Public Class MacroUserGroupUser
        <XmlElement("Name")>
        Public Property Name() As String
    End Class

#End Region

#Region "MacroUser"
    Public Class MacroUsers
        ''' <summary>
        ''' Each MacroUser is written as a Users element inside the macro's Users element.
        ''' </summary>
        <XmlElement("Users")>
        Public Property Users As New List(Of MacroUser)
    End Class

    Public Class MacroUser
        <XmlElement("MacroUserId")>
        Public Property MacroUserId As Guid

        <XmlElement("Name")>
        Public Property Name() As String

    End Class

#End Region

End Namespace
