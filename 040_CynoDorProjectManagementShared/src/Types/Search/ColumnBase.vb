Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Types.Search
''' <summary>
''' Shared column definition. The type is held as its full name in DataTypeString, qualified with
''' its assembly name when the full name alone does not resolve to it, which XML
''' serialization stores. DataType is only derived from that name and is XmlIgnore.
''' </summary>
Public Class ColumnBase
    Inherits ItemBase

#Region "Eigenschaften"

    Private _dataTypeString As String
    Private _isPrimaryKey As Boolean
    Private _format As String
    Private _table As TableBase
    Private _order As Integer

    ''' <summary>
    ''' Datentyp der Spalte
    ''' </summary>
    <DisplayName("Datentyp")>
    Property DataTypeString As String
        Get
            Return _dataTypeString
        End Get
        Set(value As String)
            _dataTypeString = value
            RaisePropertyChanged("DataTypeString")
        End Set
    End Property

    ''' <summary>
    ''' Datentyp des Suchfeldes
    ''' </summary>
    <XmlIgnore()>
    <Browsable(False)>
    Overridable Property DataType As Type
        Get
            ' Returns Nothing when Type.GetType cannot resolve the stored name, for example a type
            ' from another assembly stored without its assembly name.
            Return Type.GetType(DataTypeString)
        End Get
        Set(value As Type)
            ' value must not be Nothing. Listeners receive both DataTypeString and DataType
            ' changes.
            DataTypeString = StoredTypeName(value)
            RaisePropertyChanged("DataType")
        End Set
    End Property

    ''' <summary>
    ''' The full name, qualified with the assembly name when the full name alone does not resolve
    ''' to the type.
    ''' </summary>
    Protected Shared Function StoredTypeName(value As Type) As String
        If Type.GetType(value.FullName) Is value Then Return value.FullName
        Return value.AssemblyQualifiedName
    End Function

    ''' <summary>
    ''' Ist die Spalte ein Primärschlüssel
    ''' </summary>
    <DisplayName("Primärschlüssel")>
    Property IsPrimaryKey As Boolean
        Get
            Return _isPrimaryKey
        End Get
        Set(value As Boolean)
            _isPrimaryKey = value
            RaisePropertyChanged("IsPrimaryKey")
        End Set
    End Property

    ''' <summary>
    ''' Formatierung
    ''' </summary>
    <DisplayName("Formatierung")>
    Property Format As String
        Get
            Return _format
        End Get
        Set(value As String)
            _format = value
            RaisePropertyChanged("Format")
        End Set
    End Property

    ''' <summary>
    ''' Suchtabelle
    ''' </summary>
    <Browsable(False)>
    Public Property Table As TableBase
        Get
            Return _table
        End Get
        Set(value As TableBase)
            _table = value
            RaisePropertyChanged("Table")
        End Set
    End Property

    ''' <summary>
    ''' Reihenfolge
    ''' </summary>
    <DisplayName("Reihenfolge")>
    Public Property Order As Integer
        Get
            Return _order
        End Get
        Set(value As Integer)
            _order = value
            RaisePropertyChanged("Order")
        End Set
    End Property

#End Region

#Region "NEW"

    ''' <summary>
    ''' Definiert eine Spalte
    ''' </summary>
    Public Sub New()
        ' Every column starts as System.String, so DataTypeString is set even before
        ' deserialization fills it.
        DataType = GetType(String)
    End Sub

    ''' <summary>
    ''' Definiert eine Spalte
    ''' </summary>
    ''' <param name="colName">Name der Suchspalte</param>
    Public Sub New(colName As String)
        Me.New
        Me.Name = colName
    End Sub

#End Region

End Class
End Namespace
