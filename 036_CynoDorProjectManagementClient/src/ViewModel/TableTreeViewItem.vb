Imports System.Linq.Expressions
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' Tree node of a table (layer) of a group.
  ''' </summary>
  Public Class TableTreeViewItem
    Inherits BaseGroupTreeViewItem

    Private _isChecked As Boolean?

    Public Sub New()
      MyBase.New(Nothing, False)
    End Sub

    Public Sub New(tbl As Table, parent As TreeViewItemViewModel)
      MyBase.New(parent, False)
      Table = tbl
    End Sub

    Private _table As Table
    Public Property Table As Table
      Get
        Return _table
      End Get
      Set(value As Table)
        _table = value
        RaisePropertyChanged("Table")
        RaisePropertyChanged("Name")
      End Set
    End Property

    Public Overrides Property AliasName As String = String.Empty

    Public Overrides Property Name As String
      Get
        If Table Is Nothing Then Return BaseTreeViewItem.EmptyItemName
        Return Table.DisplayName
      End Get
      Set(value As String)
        If Table IsNot Nothing AndAlso Not String.IsNullOrEmpty(value) Then
          Table.AliasInternal = value
          RaisePropertyChanged("Name")
        End If
      End Set
    End Property

    Public Overrides Property Order As Integer
      Get
        If Table Is Nothing Then Return -1
        Return Table.Order
      End Get
      Set(value As Integer)
        If Table IsNot Nothing Then Table.Order = value
      End Set
    End Property

    Public Overrides ReadOnly Property Id As Guid
      Get
        If Table Is Nothing Then Return Guid.Empty
        Return Table.TableID
      End Get
    End Property

    Public Overrides ReadOnly Property Hierarchy As Integer = 3

    Public ReadOnly Property TableId As Guid
      Get
        Return Id
      End Get
    End Property

    ''' <summary>
    ''' Name when the table was selected, compared after a rename.
    ''' </summary>
    Public Property OldTableName As String

    ''' <summary>
    ''' Messages of the last column correction, for the protocol.
    ''' </summary>
    Public Property LogMessages As String = String.Empty

    ''' <summary>
    ''' A table with an order above zero is a map layer.
    ''' </summary>
    Public ReadOnly Property Mappable As Boolean
      Get
        Return Table IsNot Nothing AndAlso Table.IsMappable()
      End Get
    End Property

    Public ReadOnly Property IsMappable As Boolean
      Get
        Return Mappable
      End Get
    End Property

    Public ReadOnly Property IsDbTable As Boolean
      Get
        Return Table IsNot Nothing AndAlso Table.DatabasePath IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property TableExists As Boolean
      Get
        Return Table.TableExists()
      End Get
    End Property

    Public ReadOnly Property TableFileName As String
      Get
        Return Table.FileName
      End Get
    End Property

    Public ReadOnly Property ColumnInfos As IEnumerable(Of ColumnInfo)
      Get
        If Table Is Nothing Then Return New List(Of ColumnInfo)
        Return Table.ColumnInfo.OrderBy(Function(c) c.SequenceNumber)
      End Get
    End Property

    ''' <summary>
    ''' The geometry column of the table (the spatial column of its column infos).
    ''' </summary>
    Public ReadOnly Property GeometryColumn As ColumnInfo
      Get
        Return ColumnInfos.FirstOrDefault(Function(c) c.IsSpatial.GetValueOrDefault)
      End Get
    End Property

    Public ReadOnly Property PrimaryKey As String
      Get
        Return Table.PrimaryKey()
      End Get
    End Property

    Private _columnData As ColumnInfoVICollection
    ''' <summary>
    ''' The column settings rows of the table.
    ''' </summary>
    Public ReadOnly Property ColumnData As ColumnInfoVICollection
      Get
        If _columnData Is Nothing Then _columnData = New ColumnInfoVICollection(ColumnInfos.Select(Function(c) New ColumnInfoVI(c)))
        Return _columnData
      End Get
    End Property

    ''' <summary>
    ''' Columns that can be the primary key: all but the geometry column.
    ''' </summary>
    Public ReadOnly Property PrimaryKeyColumnData As List(Of ColumnInfoVI)
      Get
        Return ColumnData.Where(Function(c) Not c.IsSpatial).ToList()
      End Get
    End Property

    Public ReadOnly Property LegendDescriptionColumnData As List(Of ColumnInfoVI)
      Get
        Return ColumnData.Where(Function(c) Not c.IsSpatial).ToList()
      End Get
    End Property

    Public Property IconFilename As String

    ''' <summary>
    ''' Reads the title icon from the table metadata (TableTitleIcon).
    ''' </summary>
    Public Sub UpdateIconFilename()
      Dim md = Table.TableMetaData.FirstOrDefault(Function(m) m.Key = TableMetaDataKey.TableTitleIcon.ToString)
      IconFilename = If(md Is Nothing, Nothing, md.Value)
      RaisePropertyChanged("IconFilename")
    End Sub

    Public Function GetPropertyName(Of T)(expression As Expression(Of Func(Of T))) As String
      Return CType(expression.Body, MemberExpression).Member.Name
    End Function

    ''' <summary>
    ''' Corrects the column infos from the table's file or database structure; True when it ran.
    ''' LogMessages gets the changes.
    ''' </summary>
    Public Function CorrectAndRefreshColumnData(doResetOrder As Boolean, doCorrectData As Boolean) As Boolean
      If Not TableExists Then Return False
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        Dim tbl = bl.GetTable(Table.TableID)
        LogMessages &= ColumnData.Correct(bl, tbl, doResetOrder, doCorrectData)
        bl.SaveChanges()
      End Using
      RaisePropertyChanged("ColumnData")
      RaisePropertyChanged("PrimaryKeyColumnData")
      RaisePropertyChanged("LegendDescriptionColumnData")
      Return True
    End Function

    ''' <summary>
    ''' Points the table at the file or database table chosen in the table browser.
    ''' </summary>
    Public Sub SetTableItem(item As TableItem)
      If item Is Nothing Then Return
      If item.DatabasePath IsNot Nothing Then
        Table.DatabasePath = item.DatabasePath
        Table.DbName = item.Name
      Else
        Table.FilePath = item.FilePath
        Table.FileName = item.FileName
      End If
      _columnData = Nothing
      RaisePropertyChanged("Table")
      RaisePropertyChanged("ColumnData")
    End Sub

    ''' <summary>
    ''' A renamed table keeps its old name in the recycle bin (so a later import finds it).
    ''' </summary>
    Public Sub AddTableToRecycleBin()
      If OldTableName Is Nothing OrElse OldTableName = Name Then Return
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        bl.AddTableToRecycleBin(bl.GetTable(Table.TableID))
      End Using
      OldTableName = Name
    End Sub

    Public Overrides ReadOnly Property ImgSource As String
      Get
        Return "pack://application:,,,/CynoDor.Management;component/Images/table.png"
      End Get
    End Property

    ''' <summary>
    ''' A table has no children.
    ''' </summary>
    Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
    End Sub

    Protected Overrides Function GetIsChecked() As Boolean?
      Return _isChecked
    End Function

    Protected Overrides Sub SetIsChecked(value As Boolean?)
      SetIsChecked(value, False, True)
    End Sub

    Protected Friend Overrides Sub SetIsChecked(value As Boolean?, updateChildren As Boolean, updateParent As Boolean)
      If Nullable.Equals(value, _isChecked) Then Exit Sub
      _isChecked = value
      RaisePropertyChanged("IsChecked")
    End Sub

  End Class
End Namespace
