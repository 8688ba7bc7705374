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

  End Class
End Namespace
