Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' Which detail control the group management shows for the selected tree node.
  ''' </summary>
  Public Enum ContentControlType
    None
    Folder
    Group
    Table
  End Enum
End Namespace
