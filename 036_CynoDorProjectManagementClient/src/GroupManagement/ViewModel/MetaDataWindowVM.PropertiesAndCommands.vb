Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.ManagementData

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' The state the other parts of MetaDataWindowVM work on: the object whose metadata is edited
  ''' (DataObjekt, of the kind Type), its list of metadata rows, the selected row, the key, value
  ''' control, category and description of the entry, and the add/edit dispatch by Type.
  ''' </summary>
  Partial Public Class MetaDataWindowVM

    ''' <summary>
    ''' The control that holds the value (an editable combo box or a text box).
    ''' </summary>
    Private ReadOnly Property ControlElement As Control

    Public Sub New(controlElement As Control, isEdit As Boolean)
      Me.ControlElement = controlElement
      Me.IsEdit = isEdit
    End Sub

    Public Property IsEdit As Boolean

    Private _dataObjekt As Object
    ''' <summary>
    ''' The GroupFolder, Group, Table or User whose metadata is shown; setting it reloads the list.
    ''' </summary>
    Public Property DataObjekt As Object
      Get
        Return _dataObjekt
      End Get
      Set(value As Object)
        _dataObjekt = value
        Dim grp = TryCast(value, Group)
        If grp IsNot Nothing Then GroupApplicationName = grp.ApplicationFileName
        Dim tbl = TryCast(value, Table)
        If tbl IsNot Nothing Then
          TableName = tbl.DisplayName
          TableGroup = tbl.Group
        End If
        RefreshMetaData()
        RaisePropertyChanged("DataObjekt")
      End Set
    End Property

    Public Property TableName As String
    Public Property TableGroup As Group
    Public Property GroupApplicationName As String = String.Empty

    Public ReadOnly Property MetaDataList As New ObservableCollection(Of Object)

    Private _selectedMetaDataItem As Object
    Public Property SelectedMetaDataItem As Object
      Get
        Return _selectedMetaDataItem
      End Get
      Set(value As Object)
        _selectedMetaDataItem = value
        RaisePropertyChanged("SelectedMetaDataItem")
      End Set
    End Property

    Public Property SelectedMetaDataItemName As String
    Public Property LastSelectedMetaDataItemName As String

    Private _metaDataKeyName As String
    Public Property MetaDataKeyName As String
      Get
        Return _metaDataKeyName
      End Get
      Set(value As String)
        _metaDataKeyName = value
        RaisePropertyChanged("MetaDataKeyName")
      End Set
    End Property

    Private _description As String
    Public Property Description As String
      Get
        Return _description
      End Get
      Set(value As String)
        _description = value
        RaisePropertyChanged("Description")
      End Set
    End Property

    Private _categoryValue As String
    Public Property CategoryValue As String
      Get
        Return _categoryValue
      End Get
      Set(value As String)
        _categoryValue = value
        RaisePropertyChanged("CategoryValue")
      End Set
    End Property

    Private _categoryVisibility As Visibility = Visibility.Hidden
    Public Property CategoryVisibility As Visibility
      Get
        Return _categoryVisibility
      End Get
      Set(value As Visibility)
        _categoryVisibility = value
        RaisePropertyChanged("CategoryVisibility")
      End Set
    End Property

    Private _metadataCategories As List(Of MetadataCategory)
    ''' <summary>
    ''' The configured categories of Type (MetaDataConfig), read once.
    ''' </summary>
    Public ReadOnly Property MetadataCategories As List(Of MetadataCategory)
      Get
        If _metadataCategories Is Nothing Then _metadataCategories = If(GetMetaDataCategories(), New List(Of MetadataCategory))
        Return _metadataCategories
      End Get
    End Property

    Public ReadOnly Property MetadataCategoryMembers As List(Of MetadataCategoryMember)
      Get
        Return If(GetMetadataCategoryMembers(), New List(Of MetadataCategoryMember))
      End Get
    End Property

    ''' <summary>
    ''' The text of the value control (combo box or text box).
    ''' </summary>
    Private Function GeMetaDataValue(control As Control) As String
      Dim combo = TryCast(control, ComboBox)
      If combo IsNot Nothing Then Return If(combo.Text, TryCast(combo.SelectedItem, String))
      Dim box = TryCast(control, TextBox)
      If box IsNot Nothing Then Return box.Text
      Return Nothing
    End Function

    ''' <summary>
    ''' The category and description of the configured key MetaDataKeyName (when there is one).
    ''' </summary>
    Public Sub RefreshValues()
      Dim member = MetadataCategoryMembers.FirstOrDefault(Function(m) m.Name = MetaDataKeyName)
      If member IsNot Nothing Then
        CategoryValue = member.Category
        Description = member.Description
        CategoryVisibility = Visibility.Hidden
      Else
        CategoryVisibility = Visibility.Visible
      End If
    End Sub

    Private Sub RefreshMetaData()
      Select Case Type
        Case MetaDataTable.GroupFolder
          RefreshGroupFolderMetaData()
        Case MetaDataTable.Group
          RefreshGroupMetaData()
        Case MetaDataTable.User
          RefreshUserMetaData()
      End Select
    End Sub

    ''' <summary>
    ''' The metadata rows of the user in DataObjekt.
    ''' </summary>
    Private Sub RefreshUserMetaData()
      MetaDataList.Clear()
      Dim usr = TryCast(DataObjekt, User)
      If usr Is Nothing Then Return
      Using store = ApplicationInfo.GetInfo().ProjektManagementDataStore
        For Each md In store.UserMetaData.Where(Function(m) m.User.UserID = usr.UserID).ToList()
          MetaDataList.Add(md)
          AddHandler md.PropertyChanged, AddressOf MetaPropertyChanged
        Next
      End Using
    End Sub

    ''' <summary>
    ''' An edited row of the list is saved at once (a changed value or a changed key).
    ''' </summary>
    Private Sub MetaPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      SelectedMetaDataItem = sender
      Select Case Type
        Case MetaDataTable.GroupFolder
          SaveGroupFolderMetaDataChanges(e.PropertyName = "Value")
        Case MetaDataTable.User
          SaveUserMetaDataChanges(e.PropertyName = "Value")
      End Select
    End Sub

    Public Sub ExecuteAddMetaDataCommand()
      Select Case Type
        Case MetaDataTable.GroupFolder
          AddGroupFolderMetaData()
        Case MetaDataTable.Group
          AddGroupMetaData()
      End Select
    End Sub

    Public Sub ExecuteEditMetaDataCommand(editmetadata As Object)
      Select Case Type
        Case MetaDataTable.GroupFolder
          EditGroupFolderMetaData(editmetadata)
        Case MetaDataTable.Group
          EditGroupMetaData(editmetadata)
      End Select
    End Sub

  End Class
End Namespace
