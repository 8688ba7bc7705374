' Wraps a FileCardType enum value with its name and description for display. An instance is built
' from the enum value, from its name, or as an empty placeholder. The displayed text and the sort
' order come from Description, while equality compares Name, including against a bare string.
' Lists can therefore be matched by name but sorted by display text.
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Shared.Serializer.MultiEditorData

Namespace Manager.ViewModel
  Public Class FileCardTypeVM
    Inherits ViewModelBase
    Implements IComparable(Of FileCardTypeVM), IComparable

    Private _fileCardType As FileCardType
    Private _name As String
    Private _description As String

    Public Property FileCardType As FileCardType
      Get
        Return _fileCardType
      End Get
      Private Set(value As FileCardType)
        _fileCardType = value
      End Set
    End Property

    Public Property Name As String
      Get
        Return _name
      End Get
      Private Set(value As String)
        _name = value
      End Set
    End Property

    Public Property Description As String
      Get
        Return _description
      End Get
      Private Set(value As String)
        _description = value
      End Set
    End Property

    Sub New()
      FileCardType = Nothing
      Name = ""
      Description = ""
    End Sub

    Sub New(linktyp As FileCardType)
      FileCardType = linktyp
      Name = linktyp.GetEnumName
      Description = linktyp.GetEnumDescription
    End Sub

    ''' <summary>
    ''' With an empty name nothing is assigned, so the properties keep their default values.
    ''' </summary>
    Sub New(valueName As String)
      If valueName.IsNotEmpty Then
        FileCardType = FileCardType.GetEnum(Of FileCardType)(valueName)
        Name = valueName
        Description = FileCardType.GetEnumDescription
      End If
    End Sub

    Public Overrides Function ToString() As String
      Return Description
    End Function

    Public Function IsEmpty() As Boolean
      ' A default-constructed instance counts as empty: it has no name, no description, and a null
      ' or zero enum value.
      Return Name.IsEmpty AndAlso (FileCardType.IsNull OrElse FileCardType.Equals(CType(0, FileCardType))) AndAlso Description.IsEmpty
    End Function

    Public Function IsNotEmpty() As Boolean
      Return Not IsEmpty()
    End Function

    Public Overloads Function Equals(linktyp As FileCardTypeVM) As Boolean
      If (Nothing Is CType(linktyp, Object)) Then
        Return False
      ElseIf (Object.ReferenceEquals(CType(Me, Object), CType(linktyp, Object))) Then
        Return True
      End If

      ' Instances are equal when their Names match, whatever their Descriptions are.
      Return (linktyp.Name = Name)
    End Function

    Public Overloads Function Equals(col As String) As Boolean
      Return (col = Name)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
      ' A string argument is compared with Name, so Equals("X") matches an item whose Name is "X".
      If (TypeOf obj Is String) Then
        Return Equals(CStr(obj))
      End If

      Dim col As FileCardTypeVM = TryCast(obj, FileCardTypeVM)

      Return col.IsNotNull AndAlso Equals(col)
    End Function

    Public Overloads Function CompareTo(lnk As FileCardTypeVM) As Integer Implements IComparable(Of FileCardTypeVM).CompareTo
      Return Me.Description.CompareTo(lnk.Description)
    End Function

    Public Overloads Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
      ' Compares against obj's ToString. For another FileCardTypeVM that is its Description, which
      ' matches the typed overload.
      Return Me.Description.CompareTo(obj.ToString())
    End Function
  End Class
End Namespace
