Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' View item over a ColumnInfo row (column settings of a table): the flags of the column
  ''' settings grid write through to the row.
  ''' </summary>
  Public Class ColumnInfoVI
    Inherits ViewModelBase

    Public Sub New(columnInfo As ColumnInfo)
      Me.ColumnInfo = columnInfo
    End Sub

    Public Property ColumnInfo As ColumnInfo

    ''' <summary>
    ''' Whether the user may change the flags (set for all columns by the settings view).
    ''' </summary>
    Public Property HasModify As Boolean

    Public ReadOnly Property Name As String
      Get
        Return ColumnInfo.Name
      End Get
    End Property

    Public Property DisplayName As String
      Get
        Return ColumnInfo.DisplayName
      End Get
      Set(value As String)
        ColumnInfo.DisplayName = value
        RaisePropertyChanged("DisplayName")
      End Set
    End Property

    Public Property SequenceNumber As Integer
      Get
        Return ColumnInfo.SequenceNumber
      End Get
      Set(value As Integer)
        ColumnInfo.SequenceNumber = value
        RaisePropertyChanged("SequenceNumber")
      End Set
    End Property

    Public Property IsIncludedInQuery As Boolean
      Get
        Return ColumnInfo.IsIncludedInQuery.GetValueOrDefault
      End Get
      Set(value As Boolean)
        ColumnInfo.IsIncludedInQuery = value
        RaisePropertyChanged("IsIncludedInQuery")
      End Set
    End Property

    Public Property IsForSearchDialog As Boolean
      Get
        Return ColumnInfo.IsForSearchDialog.GetValueOrDefault
      End Get
      Set(value As Boolean)
        ColumnInfo.IsForSearchDialog = value
        RaisePropertyChanged("IsForSearchDialog")
      End Set
    End Property

    Public Property IsForFileCard As Boolean
      Get
        Return ColumnInfo.IsForFileCard.GetValueOrDefault
      End Get
      Set(value As Boolean)
        ColumnInfo.IsForFileCard = value
        RaisePropertyChanged("IsForFileCard")
      End Set
    End Property

    Public ReadOnly Property IsSpatial As Boolean
      Get
        Return ColumnInfo.IsSpatial.GetValueOrDefault
      End Get
    End Property

    ''' <summary>
    ''' A geometry column is never shown on the file card, in the search dialog or in the query.
    ''' </summary>
    Public Function IsColumnForFilecard() As Boolean
      Return Not IsSpatial
    End Function

    Public Function IsColumnForSearchDialog() As Boolean
      Return Not IsSpatial
    End Function

    Public Function IsAnIncludedInQueryColumn() As Boolean
      Return Not IsSpatial
    End Function

  End Class
End Namespace
