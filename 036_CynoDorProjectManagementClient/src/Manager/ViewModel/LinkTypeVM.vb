' Wraps one Search.LinkType value with a display name and a description for use in link lists. An
' instance comes from an enum value, from the enum's name as text, or starts empty. ToString,
' sorting and equality then work on the text fields rather than on the enum itself. IsGraphical
' separates the spatial link kinds from the column-based ones.
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.Types

Namespace Manager.ViewModel
Public Class LinkTypeVM
    Inherits SharedUI.ViewModel.ViewModelBase
    Implements IComparable(Of LinkTypeVM), IComparable

    Public Property Link As Search.LinkType
    Public Property Name As String
    Public Property Description As String

    ''' <summary>
    ''' A spatial link (by geometry) rather than one by column values.
    ''' </summary>
    Public ReadOnly Property IsGraphical As Boolean
        Get
            Select Case Link
                ' Ten kinds count as spatial; every other value, Undefined included, falls through
                ' to False.
                Case Search.LinkType.INTERSECTS, Search.LinkType.CONTAINS, Search.LinkType.WITHIN, Search.LinkType.CENTROIDWITHIN,
                     Search.LinkType.CONTAINSCENTROID, Search.LinkType.OVERLAPS, Search.LinkType.SPATIAL, Search.LinkType.SPATIAL2,
                     Search.LinkType.POLYGON, Search.LinkType.POLYGON_REVERSE
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public Sub New()
        Link = Search.LinkType.Undefined
        Name = ""
        Description = ""
    End Sub

    Public Sub New(linktype As Search.LinkType)
        Link = linktype
        Name = linktype.GetEnumName
        Description = linktype.GetEnumDescription
    End Sub

    ''' <summary>
    ''' With empty text none of the three properties is assigned here.
    ''' </summary>
    Public Sub New(valueName As String)
        If valueName.IsNotEmpty Then
            ' The enum value is parsed from the text. Name keeps the text exactly as passed, while
            ' Description is taken from the parsed value.
            Link = Link.GetEnum(Of Search.LinkType)(valueName)
            Name = valueName
            Description = Link.GetEnumDescription
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Description
    End Function

    Public Function IsEmpty() As Boolean
        ' Empty requires all three parts to be blank; an instance with a description but an
        ' Undefined link still counts as not empty.
        Return Name.IsEmpty AndAlso (Link.IsNull OrElse Link.Equals(Search.LinkType.Undefined)) AndAlso Description.IsEmpty
    End Function
    Public Function IsNotEmpty() As Boolean
        Return Not IsEmpty()
    End Function

    ''' <summary>
    ''' Two instances are equal when their Names match, even if their Link or Description differ.
    ''' </summary>
    Public Overloads Function Equals(linktyp As LinkTypeVM) As Boolean
        If Object.ReferenceEquals(Nothing, linktyp) Then Return False
        If Object.ReferenceEquals(Me, linktyp) Then Return True
        Return linktyp.Name = Name
    End Function

    Public Overloads Function Equals(col As String) As Boolean
        Return col = Name
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' A string is compared against Name, so an instance equals its own name text; an object
        ' that is neither a string nor a LinkTypeVM gives False.
        If TypeOf obj Is String Then
            Return Me.Equals(CStr(obj))
        Else
            Dim linktyp As LinkTypeVM = TryCast(obj, LinkTypeVM)
            Return linktyp.IsNotNull AndAlso Me.Equals(linktyp)
        End If
    End Function
    Public Function CompareTo(lnk As LinkTypeVM) As Integer Implements IComparable(Of LinkTypeVM).CompareTo
        ' Sorting goes by Description, the displayed text, not by Name as Equals does.
        Return String.Compare(Me.Description, lnk.Description)
    End Function

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' The untyped version compares against obj.ToString, which for another LinkTypeVM is its
        ' Description.
        Return String.Compare(Me.Description, obj.ToString)
    End Function
End Class
End Namespace
