' Base for search and result tables; adds an Id, an SQL schema and a label flag to the name and
' label. Identity rests on Id alone: both CompareTo methods order by the Guid's string form, and
' the typed Equals compares Ids. ToString prefixes the schema when one is set.
Imports System.ComponentModel
Imports CynoDor.Data
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace Types.Search
Public Class TableBase
    Inherits ItemBase
    Implements IComparable, IComparable(Of TableBase), IEquatable(Of TableBase)

#Region "Felder"

    ''' <summary>
    ''' Starts as Guid.Empty, so tables whose Id was never set compare equal and sort together.
    ''' </summary>
    Private _id As Guid
    Private _schema As String
    Private _labelVisible As Boolean

#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' Id der Tabelle
    ''' </summary>
    <PropertyOrder(0)>
    <Browsable(False)>
    Public Property Id As Guid
        Get
            Return _id
        End Get
        Set(value As Guid)
            _id = value
            RaisePropertyChanged("Id")
        End Set
    End Property

    ''' <summary>
    ''' SQL-Schema
    ''' </summary>
    <PropertyOrder(3)>
    <Browsable(False)>
    Public Property [Schema] As String
        Get
            Return _schema
        End Get
        Set(value As String)
            _schema = value
            RaisePropertyChanged("Schema")
        End Set
    End Property

    ''' <summary>
    ''' Soll die Beschriftung angezeigt werden
    ''' </summary>
    <PropertyOrder(3)>
    <DisplayName("Beschriftung anzeigen")>
    Public Overridable Property LabelVisible As Boolean
        Get
            Return _labelVisible
        End Get
        Set(value As Boolean)
            _labelVisible = value
            RaisePropertyChanged("LabelVisible")
        End Set
    End Property

#End Region

#Region "Nicht-Overrides"


    Public Overrides Function ToString() As String
        ' Example: Schema "dbo" and Name "Orders" give "dbo.Orders"; with an empty schema only the
        ' name is returned.
        Return If([Schema].IsEmpty, Me.Name, [String].Format("{0}.{1}", [Schema], Me.Name))
    End Function


    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' obj must be a TableBase; for anything else TryCast yields Nothing and reading its Id
        ' throws.
        Return [String].Compare(Me.Id.ToString, TryCast(obj, TableBase).Id.ToString)
    End Function

    Public Function CompareTo(ByVal other As TableBase) As Integer Implements IComparable(Of TableBase).CompareTo
        ' Compares the Guid strings with String.Compare, so the order follows their text rather
        ' than Guid.CompareTo; other must not be Nothing.
        Return [String].Compare(Me.Id.ToString, other.Id.ToString)
    End Function

    ''' <summary>
    ''' Only this typed overload compares by Id; Object.Equals and GetHashCode are not overridden in
    ''' this class.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As TableBase) As Boolean Implements IEquatable(Of TableBase).Equals
        Return Me.Id.Equals(other.Id)
    End Function

#End Region

End Class
End Namespace
