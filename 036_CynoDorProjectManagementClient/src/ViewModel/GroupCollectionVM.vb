Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' Entry of a group collection list (login, user settings): a stored collection or one of the
  ''' special entries of CollectionType.
  ''' </summary>
  Public Class GroupCollectionVM
    Inherits ViewModelBase

    Public Enum CollectionType
      FromDb
      NoCollection
      LastCollection
      LastGroups
      Groups
      All
    End Enum

    Public Property Type As CollectionType = CollectionType.FromDb

    Public Property GroupCollection As GroupCollection

    ''' <summary>
    ''' The collection's id as stored in the user settings; for a special entry the name of its type.
    ''' </summary>
    Public ReadOnly Property Id As String
      Get
        If Type = CollectionType.FromDb AndAlso GroupCollection IsNot Nothing Then Return GroupCollection.GroupCollectionID.ToString
        Return Type.ToString
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Select Case Type
          Case CollectionType.FromDb
            Return If(GroupCollection Is Nothing, String.Empty, GroupCollection.Name)
          Case CollectionType.NoCollection
            Return "(keine)"
          Case CollectionType.LastCollection
            Return "(zuletzt geöffnet)"
          Case CollectionType.LastGroups, CollectionType.Groups
            Return "(zuletzt geöffnete Gruppen)"
          Case Else
            Return "(alle)"
        End Select
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return Name
    End Function

  End Class
End Namespace
