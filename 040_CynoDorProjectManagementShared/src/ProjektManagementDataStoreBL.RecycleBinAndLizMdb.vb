' Archives table definitions into a recycle-bin store and declares the license data contracts
' LizMDB and TabKey. RecycleTable builds a ColumnInfo XML element from the table's columns and
' gets a TabType element from GetTableType, which reads the table's file. It then uses
' GetRecycleTable to find an entry by case-insensitive name, updates that entry or adds a new one,
' and saves. The setters of the two contract classes raise PropertyChanged only when the stored
' value differs, and LizMDB holds a Liz array plus one TabKey.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared
Imports CynoDor.Data.Model.Utilities
Imports CynoDor.Project.Management.Shared.LicenseService
Imports CynoDor.Project.Management.Shared.Extensions
Imports System.Data.Entity
Imports CynoDor.Data.Model

Partial Public Class ProjektManagementDataStoreBL

End Class

Public Class RecycleBinBL

    ''' <summary>
    ''' Holds the store that is queried, added to and saved within this class; it is set once by the
    ''' constructor.
    ''' </summary>
    Private Property DataStore As CynoDor_ProjektManagementDataStore
    ''' <summary>
    ''' Backing field for SeamlessRegex; it stays Nothing until that property is first read.
    ''' </summary>
    Private _seamlessRegex As System.Text.RegularExpressions.Regex


    Public Sub New(dataStore As CynoDor_ProjektManagementDataStore)
        Me.DataStore = dataStore
    End Sub

    ''' <summary>
    ''' Builds the regex on first access and reuses it afterwards; the pattern matches the literal
    ''' text "\IsSeamless" = "TRUE" with its quotes, where the doubled backslash stands for one
    ''' literal backslash.
    ''' </summary>
    Private ReadOnly Property SeamlessRegex As System.Text.RegularExpressions.Regex
        Get
            If _seamlessRegex Is Nothing Then
                _seamlessRegex = New System.Text.RegularExpressions.Regex("""\\IsSeamless"" = ""TRUE""")
            End If
            Return _seamlessRegex
        End Get
    End Property

    ''' <summary>
    ''' Writes one recycle-bin row per table display name, so recycling the same name twice
    ''' overwrites the earlier column and type data.
    ''' </summary>
    Public Sub RecycleTable(table As Table)

        Dim tableName As String = table.DisplayName

        'InnerXml
        Dim listOfInnerXmlStr As List(Of System.Xml.Linq.XElement)
        ' If GetColumnsFromTabOrDb throws for any reason, the columns are read from
        ' table.ColumnInfo instead, producing the same Column/Name/DataType/DataTypeLength layout.
        Try
            Dim columnCollection = (From col As Column In table.GetColumnsFromTabOrDb()
                                    Select New XElement("Column",
                                       New XElement("Name", col.Name),
                                       New XElement("DataType", col.DataType),
                                       New XElement("DataTypeLength", col.DataTypeLength)
                                       )).ToList()
            listOfInnerXmlStr = columnCollection
        Catch ex As Exception
            Dim columnCollection = (From col As ColumnInfo In table.ColumnInfo
                                    Select New XElement("Column",
                                       New XElement("Name", col.Name),
                                       New XElement("DataType", col.DataType),
                                       New XElement("DataTypeLength", col.DataTypeLength)
                                       )).ToList
            listOfInnerXmlStr = columnCollection
        End Try

        ' With two columns this gives
        ' <ColumnInfo><Column>…</Column><Column>…</Column></ColumnInfo>, and with no columns it
        ' gives <ColumnInfo />.
        Dim InnerXmlStr As XElement = New XElement("ColumnInfo", listOfInnerXmlStr)


        Dim TypeStr = GetTableType(table)

        ' Lookup is by display name with case ignored, so "Orders" finds an entry stored as
        ' "ORDERS".
        Dim recTab As CynoDor.Project.ManagementData.RecycleBinTable = GetRecycleTable(tableName)

        ' An existing entry keeps its Guid and stored name, and only its ColumnInfo and MetaData
        ' strings are replaced.
        If recTab IsNot Nothing Then
            recTab.ColumnInfo = InnerXmlStr.ToString
            ' MetaData stores the whole element as text, for example <TabType>SEAMLESS</TabType>.
            recTab.MetaData = TypeStr.ToString
        Else
            recTab = RecycleBinTable.CreateRecycleBinTable(Guid.NewGuid(), table.DisplayName, InnerXmlStr.ToString)
            recTab.MetaData = TypeStr.ToString()

            DataStore.AddToRecycleBinTable(recTab)
        End If

        ' A single SaveChanges call commits either the update or the insert.
        DataStore.SaveChanges()

    End Sub

    ''' <summary>
    ''' Returns &lt;TabType&gt;&lt;/TabType&gt; with empty content unless a readable table file
    ''' yields a type, in which case that type becomes the element's text.
    ''' </summary>
    Private Function GetTableType(ByVal table As Table) As System.Xml.Linq.XElement
        Dim xmlstring As XElement = New XElement("TabType", "")
        ' The file is inspected only when FilePath is set. For any other table the element stays
        ' empty.
        If table.FilePath IsNot Nothing Then
            Dim FileName = table.GetFileName()
            If System.IO.File.Exists(FileName) Then
                Try
                    Dim fileContent As String = System.IO.File.ReadAllText(FileName)
                    Dim match = SeamlessRegex.Match(fileContent)

                    ' A seamless marker found anywhere in the file takes precedence over any type
                    ' line.
                    If match.Success Then
                        xmlstring.Add("SEAMLESS")
                    Else
                        ' The content is split on Environment.NewLine, and each piece is trimmed
                        ' before it is tested.
                        Dim lines() = System.Text.RegularExpressions.Regex.Split(fileContent, System.Environment.NewLine)

                        For Each line As String In lines

                            line = line.Trim

                            ' The first line that StartsWithIC matches against "type" decides the
                            ' result, and Exit For stops the scan there.
                            If line.StartsWithIC("type") Then
                                Dim typeLine = line.Split(" "c)
                                ' Takes the second space-separated token and strips its quotes, so
                                ' a line such as type "ABC" gives ABC. A matching line with no
                                ' space makes typeLine(1) throw, and the Catch below handles it.
                                Dim TabTypestrings = typeLine(1)
                                TabTypestrings = TabTypestrings.Replace("""", "")
                                xmlstring.Add(TabTypestrings)
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ' Any read or parse error shows a warning naming the table, logs the exception
                    ' and returns the element still empty.
                    Helper.MessageBoxWarning(String.Format("Fehler: RecycleBinBL.GetTableType kann den Relationstyp von {0} nicht ermitteln.", table.DisplayName))
                    ApplicationInfo.GetInfo().Protocol.Write(ex)
                End Try
            End If
        ElseIf table.DatabasePath IsNot Nothing Then

        End If
        Return xmlstring
    End Function

    ''' <summary>
    ''' Returns the first entry whose lowercased name equals the lowercased argument, or Nothing
    ''' when no entry matches. The query is executed twice, once for Count and once for First.
    ''' </summary>
    Public Function GetRecycleTable(ByVal tableName As String) As CynoDor.Project.ManagementData.RecycleBinTable
        If (From t As CynoDor.Project.ManagementData.RecycleBinTable In DataStore.RecycleBinTable Where t.Name.ToLower() = tableName.ToLower()).Count > 0 Then
            Return (From t In DataStore.RecycleBinTable Where t.Name.ToLower() = tableName.ToLower() Select t).First()
        Else
            Return Nothing
        End If
    End Function

End Class

Namespace LicenseService
''' <summary>
''' Data contract for the LizMDB payload. ExtensionData keeps members that this class does not
''' declare, so they survive a deserialize/serialize round trip.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute(Name:="LizMDB", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model"), System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
Public Class LizMDB
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Excluded from binary serialization; the data contract serializer fills it through the
    ''' ExtensionData property.
    ''' </summary>
    <System.NonSerializedAttribute()> _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    ''' <summary>
    ''' Optional for serialization, so a payload without Liz leaves this field Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private LizField() As LicenseService.Liz

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private TabKeyField As LicenseService.TabKey

    <Global.System.ComponentModel.BrowsableAttribute(False)> _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property Liz() As LicenseService.Liz()
        Get
            Return Me.LizField
        End Get
        Set(value As LicenseService.Liz())
            ' The comparison is by reference, so assigning the same array instance raises nothing,
            ' while a new array with equal contents still raises Liz.
            If (Object.ReferenceEquals(Me.LizField, value) <> True) Then
                Me.LizField = value
                Me.RaisePropertyChanged("Liz")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property TabKey() As LicenseService.TabKey
        Get
            Return Me.TabKeyField
        End Get
        Set(value As LicenseService.TabKey)
            ' Raises TabKey only when a different instance is assigned; changes made inside the
            ' existing TabKey do not raise this event.
            If (Object.ReferenceEquals(Me.TabKeyField, value) <> True) Then
                Me.TabKeyField = value
                Me.RaisePropertyChanged("TabKey")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with the given property name; the setters pass the exact property
    ''' name as a string.
    ''' </summary>
    Protected Sub RaisePropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Data contract carrying a comment, two integer values and an Updateable flag, with the same
''' change-notification pattern as LizMDB.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute(Name:="TabKey", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model"), System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
Public Class TabKey
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()> _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private CommentField As String

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private ComputerCodeField As Integer

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private KeyField As Integer

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private UpdateableField As Boolean

    <Global.System.ComponentModel.BrowsableAttribute(False)> _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property Comment() As String
        Get
            Return Me.CommentField
        End Get
        Set(value As String)
            ' Strings are compared by reference here, so an equal string held in a different
            ' instance still raises Comment.
            If (Object.ReferenceEquals(Me.CommentField, value) <> True) Then
                Me.CommentField = value
                Me.RaisePropertyChanged("Comment")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property ComputerCode() As Integer
        Get
            Return Me.ComputerCodeField
        End Get
        Set(value As Integer)
            ' Value types are compared with Equals, so assigning the current number again raises
            ' no event.
            If (Me.ComputerCodeField.Equals(value) <> True) Then
                Me.ComputerCodeField = value
                Me.RaisePropertyChanged("ComputerCode")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property Key() As Integer
        Get
            Return Me.KeyField
        End Get
        Set(value As Integer)
            If (Me.KeyField.Equals(value) <> True) Then
                Me.KeyField = value
                Me.RaisePropertyChanged("Key")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property Updateable() As Boolean
        Get
            Return Me.UpdateableField
        End Get
        Set(value As Boolean)
            ' Only a real flip between True and False raises Updateable.
            If (Me.UpdateableField.Equals(value) <> True) Then
                Me.UpdateableField = value
                Me.RaisePropertyChanged("Updateable")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

End Class


End Namespace
