' Wraps an optional sort number so that items can be ordered by it, with entries that have no
' number placed last. Setting Sort updates the derived Index. Both comparison methods compare only
' Index.
Imports CynoDor.SharedUI.ViewModel

Namespace Manager.ViewModel
    Public Class SortVM : Inherits ViewModelBase : Implements IComparable(Of SortVM), IComparable
        Public Property Sort() As Integer?
            Get
                Return _sort
            End Get
            Set(value As Integer?)
                _sort = value
                ' Setting a non-null value copies it into Index; null gives Integer.MaxValue.
                If Me._sort.IsNull Then
                    Me.Index = Integer.MaxValue
                Else
                    Me.Index = Me._sort.Value
                End If
                Me.RaisePropertyChanged("Sort")
            End Set
        End Property

        Private _sort As Integer?

        ''' <summary>
        ''' Only the Sort setter and the constructors assign this. It holds Integer.MaxValue
        ''' whenever Sort is Nothing.
        ''' </summary>
        Public Property Index() As Integer
            Get
                Return _index
            End Get
            Private Set(Value As Integer)
                _index = value
                Me.RaisePropertyChanged("Index")
            End Set
        End Property

        Private _index As Integer

        Public Sub New()
            Sort = Nothing
            Index = Integer.MaxValue
        End Sub

        Public Sub New(sortvalue As Integer?)
            Sort = sortvalue
            Index = If(sortvalue.IsNotNull, sortvalue.Value, Integer.MaxValue)
        End Sub

        Public Overrides Function ToString() As String
            Return Sort.ToString
        End Function
        ''' <summary>
        ''' Compares Index values, so Sort 3 against a null Sort gives 3.CompareTo(Integer.MaxValue)
        ''' = -1, and two null entries compare as equal.
        ''' </summary>
        Public Overloads Function CompareTo(srt As SortVM) As Integer Implements System.IComparable(Of SortVM).CompareTo
            Return Me.Index.CompareTo(srt.Index)
        End Function

        Public Overloads Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
            ' The argument must be a SortVM; any other type makes CType throw an
            ' InvalidCastException.
            Dim srt As SortVM = CType(obj, SortVM)
            Return Me.Index.CompareTo(srt.Index)
        End Function
    End Class
End Namespace
